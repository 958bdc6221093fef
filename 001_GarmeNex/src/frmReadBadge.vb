' Badge entry dialog that identifies the employee checking in or out. On load it makes sure the
' shared DBMgr exists. On OK it hashes the typed badge number with MD5 and looks it up, and an
' unknown badge can be registered as a new employee. The found record is left in EmpRec for the
' caller, and a blank entry closes the dialog in read-only mode; a nine-character known badge
' submits as soon as it is typed, and Enter submits any non-empty entry.
Imports NapexCommon

Public Class frmReadBadge
    ''' <summary>
    ''' Set by btnOK_Click and cleared by Cancel; callers read it after the dialog closes.
    ''' </summary>
    Public EmpRec As EmployeeRecord

    ''' <summary>
    ''' Creates the shared DBMgr only if the connection test passes. If setup is chosen, the load
    ''' runs again so the new settings are retested, also after DBMgr failed to be created.
    ''' Answering No leaves DBMgr as Nothing.
    ''' </summary>
    Private Sub frmReadBadge_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Success As Boolean = False
        Try
            If DBMgr Is Nothing Then
                If TestSQLConnectionString(My.Settings.SQLConnectionString) Then
                    DBMgr = New DBControl(My.Settings.SQLConnectionString)
                Else
                    If MsgBox("There was an error reaching the database, would you like to go into setup to correct the problem?", MsgBoxStyle.YesNo, "Database Error") = MsgBoxResult.Yes Then
                        Dim frmSetup As New frmSetup
                        frmSetup.ShowDialog()
                        frmReadBadge_Load(sender, e)
                    End If
                End If

            End If
        Catch ex As Exception
            ' Errors thrown while testing the connection or creating DBMgr lead to the same setup
            ' prompt as a failed test.
            If MsgBox("There was an error reaching the database, would you like to go into setup to correct the problem?", MsgBoxStyle.YesNo, "Database Error") = MsgBoxResult.Yes Then
                Dim frmSetup As New frmSetup
                frmSetup.ShowDialog()
                frmReadBadge_Load(sender, e)
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Sets the prompt text shown above the badge box.
    ''' </summary>
    Public Function SetLabelText(ByVal strText As String) As Boolean
        Me.lblMessage.Text = strText
    End Function

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Cancel leaves EmpRec as Nothing so the caller can tell that no badge was read.
        EmpRec = Nothing
        Me.txtBadgeNumber.Text = ""
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim EncID As String = ""

        Try
            If txtBadgeNumber.Text = "" Then
                ' An empty entry sets the shared IsReadOnly flag and closes without identifying
                ' anyone.
                IsReadOnly = True
                Me.Close()
                Return
            Else
                EmpRec = New EmployeeRecord
                EmpRec.TagID = txtBadgeNumber.Text
                ' Employees are stored and looked up by the hash of the badge number, while TagID
                ' keeps the number as typed.
                EncID = GenerateMD5Hash(txtBadgeNumber.Text)
                ' Without a DBMgr, no lookup is made and only the text box is cleared.
                If Not DBMgr Is Nothing Then
                    If DBMgr.LookupEmployeeById(EncID, EmpRec, True) Then
                        Me.Close()
                    End If
                    ' If the lookup leaves EmpRec as Nothing, the badge is unknown and the user
                    ' may register it.
                    If EmpRec Is Nothing Then
                        If MsgBox("Could not find user with User ID " & txtBadgeNumber.Text & ".  Would you like to Create a New User?", MsgBoxStyle.YesNo, "Create New User?") = MsgBoxResult.Yes Then
                            Dim FirstName As String = InputBox("Enter User First Name", "First Name")
                            Dim LastName As String = InputBox("Enter the Last Name", "Last Name")
                            If ((FirstName <> "")) And ((LastName <> "")) Then
                                Dim newEmpRec As New EmployeeRecord(EncID, LastName, FirstName, txtBadgeNumber.Text)
                                DBMgr.InsertEmployee(newEmpRec)
                            Else
                                MsgBox("Employee Not Created.  Must have first and last names")
                            End If
                            ' Reads the employee back by raw tag ID into CurrentUserCheckingInOut.
                            ' This runs even when a name was blank and nothing was inserted.
                            CurrentUserCheckingInOut = DBMgr.LookUpEmployeeByTagID(txtBadgeNumber.Text)
                        Else
                            CurrentUserCheckingInOut = Nothing
                            Return
                        End If
                    End If
                End If

                ' Clearing the text also raises TextChanged, which does nothing at length zero.
                Me.txtBadgeNumber.Text = ""
            End If
        Catch ex As Exception
            MsgBox(Utilities.getFullErrorMessage(ex))
        Finally

        End Try
    End Sub

    Private Sub txtBadgeNumber_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBadgeNumber.KeyUp
        If e.KeyCode = Keys.Enter Then
            If txtBadgeNumber.Text <> "" Then
                ' The OK handler does not use its sender or event arguments, so Nothing is passed
                ' for both.
                btnOK_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub txtBadgeNumber_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBadgeNumber.TextChanged
        ' Reaching exactly nine characters submits without Enter when they are a known badge, so a
        ' longer badge number can still be typed; it needs Enter or OK, as an unknown one does.
        If Me.txtBadgeNumber.Text.Length = 9 AndAlso DBMgr IsNot Nothing AndAlso DBMgr.LookupEmployeeById(GenerateMD5Hash(Me.txtBadgeNumber.Text), New EmployeeRecord, False) Then
            btnOK_Click(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Opens and closes a throwaway connection. A SQL error, or any other exception such as a
    ''' malformed connection string, returns False, and Using disposes the connection either way.
    ''' </summary>
    Private Function TestSQLConnectionString(ByVal ConnString As String) As Boolean
        Try
            Try
                Using Conn As New SqlClient.SqlConnection
                    Conn.ConnectionString = ConnString
                    Conn.Open()
                    Conn.Close()
                End Using
                Return True
            Catch ex As SqlClient.SqlException
                Return False
            End Try
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
