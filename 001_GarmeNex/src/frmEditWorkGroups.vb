''' <summary>
''' Lets staff add and remove work groups. AllWorkGroups is refreshed from the database after each
''' change; the main form rebuilds its work-group tabs when this form closes.
''' </summary>
Public Class frmEditWorkGroups

    Private Sub frmEditWorkGroups_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadWorkGroups()
        Catch ex As Exception
            MsgBox(Utilities.getFullErrorMessage(ex))
        End Try
    End Sub

    ''' <summary>
    ''' AllWorkGroups is refilled from the database first, and the list box is then rebuilt from it.
    ''' Other forms, such as the tool editor's work-group combo, read that same list.
    ''' </summary>
    Private Sub LoadWorkGroups()
        DBMgr.GetWorkGroups(AllWorkGroups)
        lstWorkGroups.Items.Clear()
        For Each workGroup As String In AllWorkGroups
            lstWorkGroups.Items.Add(workGroup)
        Next
    End Sub

    Private Sub btnAddWorkGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddWorkGroup.Click
        Try
            ' Only an empty box is refused; text made only of spaces is passed on to
            ' InsertWorkGroup.
            If txtNewWorkGroup.Text = "" Then
                MsgBox("WorkGroup can't be blank")
                txtNewWorkGroup.Focus()
                Return
            End If
            ' The list is reloaded and the box cleared only when the insert reports success. On
            ' False the typed name stays, ready to be corrected.
            If DBMgr.InsertWorkGroup(txtNewWorkGroup.Text) Then
                LoadWorkGroups()
                txtNewWorkGroup.Text = ""
            End If
            txtNewWorkGroup.Focus()
        Catch ex As Exception
            MsgBox(Utilities.getFullErrorMessage(ex))
        End Try
    End Sub

    Private Sub btnRemoveWorkGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveWorkGroup.Click
        Try
            ' With no selection, the click does nothing.
            If lstWorkGroups.SelectedItem IsNot Nothing Then
                If DBMgr.DeleteWorkGroup(lstWorkGroups.SelectedItem.ToString) Then
                    LoadWorkGroups()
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
