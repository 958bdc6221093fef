' Lets the user view, add and delete stored remarks in a list box. Every path ends in LoadRemarks,
' which fills lstRemarks from the shared AllRemarks list and asks DBMgr for that list only when it
' is Nothing. The add and delete handlers first refresh AllRemarks from DBMgr and then reload the
' list, so it matches the database.
Imports NapexCommon

Public Class frmEditRemarks
    Private Sub frmEditRemarks_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoadRemarks()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub LoadRemarks()
        Dim remark As String
        Try
            lstRemarks.Items.Clear()
            If AllRemarks Is Nothing Then
                AllRemarks = DBMgr.GetAllRemarks
            End If
            For Each remark In AllRemarks
                lstRemarks.Items.Add(remark)
            Next
        Catch ex2 As Exception
            MsgBox(Utilities.getFullErrorMessage(ex2))
        End Try

    End Sub

    Private Sub btnRemoveRemark_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemoveRemark.Click
        Dim sSelectedRemark As String
        Try
            ' With nothing selected, SelectedItems(0) throws, and the Catch shows that error
            ' instead of deleting anything.
            sSelectedRemark = lstRemarks.SelectedItems(0).ToString
            If sSelectedRemark <> "" Then
                ' The cache and list are rebuilt only when DBMgr reports that the delete
                ' succeeded.
                If DBMgr.DeleteRemark(sSelectedRemark) Then
                    AllRemarks = DBMgr.GetAllRemarks
                    LoadRemarks()
                End If

            End If
        Catch ex2 As Exception
            MsgBox(Utilities.getFullErrorMessage(ex2))
        End Try

    End Sub

    Private Sub btnDone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDone.Click
        Me.Close()
    End Sub

    Private Sub btnAddRemark_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddRemark.Click
        Try

            If txtNewRemark.Text = "" Then
                MsgBox("Remark can't be blank")
                txtNewRemark.Focus()
                Return
            End If
            ' When the insert does not succeed, the typed text stays in the box.
            If DBMgr.InsertRemark(txtNewRemark.Text) Then
                AllRemarks = DBMgr.GetAllRemarks
                LoadRemarks()
                txtNewRemark.Text = ""
            End If
            txtNewRemark.Focus()
        Catch ex As Exception
            MsgBox(Utilities.getFullErrorMessage(ex))
        End Try
    End Sub

    Private Sub txtNewRemark_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtNewRemark.KeyUp
        Try
            If e.KeyCode = Keys.Enter Then
                ' Enter adds the remark through the button handler, which never reads the Nothing
                ' sender or arguments.
                btnAddRemark_Click(Nothing, Nothing)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

End Class
