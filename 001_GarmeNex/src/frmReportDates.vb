''' <summary>
''' Sets the report period: BeginDate and EndDate, which the lists, the reports and the handheld
''' export read.
''' </summary>
Public Class frmReportDates

    Private Sub frmReportDates_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dtpBeginDate.Value = My.Settings.BeginDate
        dtpEndDate.Value = My.Settings.EndDate
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            ' Only the dates are kept; the time-in-zone reports compare dates only.
            My.Settings.BeginDate = dtpBeginDate.Value.Date
            My.Settings.EndDate = dtpEndDate.Value.Date
            My.Settings.Save()
            Me.Close()
        Catch ex As Exception
            MsgBox(Utilities.getFullErrorMessage(ex))
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
