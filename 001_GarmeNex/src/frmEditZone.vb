''' <summary>
''' Lets staff add and remove zones. AllZones is refreshed from the database after each change,
''' so Select Zone offers the same list.
''' </summary>
Public Class frmEditZone

    Private Sub frmEditZone_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadZones()
        Catch ex As Exception
            MsgBox(Utilities.getFullErrorMessage(ex))
        End Try
    End Sub

    ''' <summary>
    ''' AllZones is refilled from the database, and the list box is rebuilt from that shared list
    ''' rather than read separately.
    ''' </summary>
    Private Sub LoadZones()
        DBMgr.GetZones(AllZones)
        lstZones.Items.Clear()
        For Each zone As String In AllZones
            lstZones.Items.Add(zone)
        Next
    End Sub

    Private Sub btnAddZone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddZone.Click
        Try
            ' Only an empty box is refused; spaces alone still reach InsertZone.
            If txtNewZone.Text = "" Then
                MsgBox("Zone can't be blank")
                txtNewZone.Focus()
                Return
            End If
            ' The zone list and the text box change only when InsertZone returns True. On False
            ' the typed zone is left in place.
            If DBMgr.InsertZone(txtNewZone.Text) Then
                LoadZones()
                txtNewZone.Text = ""
            End If
            txtNewZone.Focus()
        Catch ex As Exception
            MsgBox(Utilities.getFullErrorMessage(ex))
        End Try
    End Sub

    Private Sub btnRemoveZone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveZone.Click
        Try
            If lstZones.SelectedItem IsNot Nothing Then
                ' The list is reloaded only when DeleteZone returns True.
                If DBMgr.DeleteZone(lstZones.SelectedItem.ToString) Then
                    LoadZones()
                End If
            End If
        Catch ex As Exception
            MsgBox(Utilities.getFullErrorMessage(ex))
        End Try
    End Sub

    Private Sub btnDone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDone.Click
        Me.Close()
    End Sub

End Class
