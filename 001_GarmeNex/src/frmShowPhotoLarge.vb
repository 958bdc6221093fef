''' <summary>
''' Shows one tool photo at a large size. The main form opens it on hover or click and closes it
''' itself (mouse leave or tmrClosePhoto), so the form has no buttons.
''' </summary>
Public Class frmShowPhotoLarge

    Public Sub New(ByVal PhotoPath As String)
        InitializeComponent()
        ' The picture box loads the file from the path itself, as picTool does on the main form.
        picPhoto.ImageLocation = PhotoPath
    End Sub

End Class
