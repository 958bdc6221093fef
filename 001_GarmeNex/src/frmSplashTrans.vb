''' <summary>
''' Splash screen with the program name and version. The main form shows and closes it from the
''' bwSplashy worker at start-up and from About.
''' </summary>
Public Class frmSplashTrans

    Private Sub frmSplashTrans_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblVersion.Text = "Version:  " & My.Application.Info.Version.ToString
    End Sub

End Class
