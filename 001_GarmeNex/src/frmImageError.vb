''' <summary>
''' Shows an object the machine-vision service returned that is not in the database: its image
''' and the caller's message.
''' </summary>
Public Class frmImageError

    Public Sub New(ByVal ImagedTool As Newton.ToolObject, ByVal Message As String)
        InitializeComponent()
        lblMessage.Text = Message
        ' An object sent without an image leaves the picture empty.
        If ImagedTool.toolImage IsNot Nothing Then
            picTool.Image = Image.FromStream(New System.IO.MemoryStream(ImagedTool.toolImage))
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

End Class
