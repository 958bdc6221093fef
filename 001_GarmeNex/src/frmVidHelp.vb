''' <summary>
''' Lists the video tutorials and opens the chosen one in the program Windows associates with
''' its file type. The videos are the .wmv files beside GarmeNex.exe, as the User's Guide is.
''' </summary>
Public Class frmVidHelp

    Private Sub frmVidHelp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        For Each VideoFile As String In IO.Directory.GetFiles(Application.StartupPath, "*.wmv")
            lstVideos.Items.Add(IO.Path.GetFileName(VideoFile))
        Next
    End Sub

    Private Sub btnPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlay.Click
        Dim VideoPath As String
        Try
            If lstVideos.SelectedIndex < 0 Then Return
            VideoPath = Application.StartupPath & "\" & lstVideos.SelectedItem
            If IO.File.Exists(VideoPath) Then
                Process.Start(VideoPath)
            Else
                MsgBox("Can't find video  (" & VideoPath & ").  You will have to open manually")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub lstVideos_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstVideos.DoubleClick
        btnPlay_Click(Nothing, Nothing)
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class
