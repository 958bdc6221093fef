''' <summary>
''' Shows one HTML report, built by the caller, with the given window title.
''' </summary>
Public Class frmWebBrowser
    ''' <summary>
    ''' The report exactly as the caller built it; the browser is given it when the form loads.
    ''' </summary>
    Public ReadOnly ReportHtml As String

    Public Sub New(ByVal Html As String, ByVal Title As String)
        InitializeComponent()
        ReportHtml = Html
        Me.Text = Title
    End Sub

    Private Sub frmWebBrowser_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        wbReport.DocumentText = ReportHtml
    End Sub

End Class
