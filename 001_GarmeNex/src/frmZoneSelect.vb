''' <summary>
''' Lets the user pick one zone from the shared AllZones list, which must be filled before the form
''' loads, and stores the choice in the global CurrentZone. OK, or a double-click on the list,
''' accepts only when exactly one zone is selected: with none, a message appears and the form stays
''' open; with several, the selection is cleared. Cancel closes the form and leaves CurrentZone as
''' it was.
''' </summary>
Public Class frmZoneSelect

    Private Sub frmZoneSelect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        For Each zone As String In AllZones
            lstZones.Items.Add(zone)
        Next
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim selections As Integer = lstZones.SelectedItems.Count

        If selections = 0 Then
            MsgBox("Nothing selected")
        ElseIf selections = 1 Then
            CurrentZone = lstZones.SelectedItems(0).ToString()
            Me.Close()
        ElseIf selections > 1 Then
            MsgBox("Please select only one zone")
            lstZones.SelectedItems.Clear()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub lstZones_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstZones.DoubleClick
        btnOK_Click(Nothing, Nothing)
    End Sub

    Private Sub lstZones_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstZones.SelectedIndexChanged

    End Sub
End Class
