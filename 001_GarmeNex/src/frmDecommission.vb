''' <summary>
''' Form whose load handler is empty, so opening it runs no code.
''' </summary>
Public Class frmDecommission

    Private Sub frmDecommission_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
