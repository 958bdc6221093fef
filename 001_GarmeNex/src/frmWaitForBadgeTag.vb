''' <summary>
''' "Present your badge" prompt for the RFID and OCR badge types. ScanBadge opens it, and the code
''' that reads the badge stores the user in Globals.CurrentUserCheckingInOut and then closes it.
''' </summary>
Public Class frmWaitForBadgeTag

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Closing without a badge leaves CurrentUserCheckingInOut as Nothing, so nobody signs in.
        Me.Close()
    End Sub

End Class
