' Loads the TagAssoc and Tools tables from the desktop SQL Server database and rebuilds them in
' the SQL CE file named in My.Settings.CE_DB_Location. It then sends that file to the handheld
' through ActiveSyncManager. Next it copies every file the handheld lists back to the desktop and
' deletes those files from the handheld. The whole sync runs from the form's Load event, and the
' form closes itself afterwards whatever the outcome. Status is shown in the form caption and the
' pbStatus progress bar.
Imports NapexCommon.RFID
Imports RenleTro

Public Class frmSynchHandHeld

    ''' <summary>
    ''' The Finally closes the form after success, failure, or the early exit when the mobile
    ''' database file is missing.
    ''' </summary>
    Private Sub frmSynchHandHeld_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Cursor = Cursors.WaitCursor
        Try
            SynchHandHeld()
        Catch ex As Exception
            MsgBox("Error loading tables:  " & ex.Message)
        Finally
            Me.Cursor = Cursors.Default
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a quoted SQL literal, e.g. it's becomes
    ''' it''s. DBNull values become empty strings. The tag association's text columns go in this way.
    ''' </summary>
    Private Function SqlText(ByVal value As Object) As String
        ' Callers must not pass Nothing, because ToString would then throw.
        Return value.ToString.Replace("'", "''")
    End Function

    Private Sub SynchHandHeld()
        Dim DesktopDA As New NapexCommon.DataAccess(NapexCommon.DataAccess.enumDBType.MSSQL, My.Settings.SQLConnectionString)
        Dim HandHeldDA As New NapexCommon.DataAccess(NapexCommon.DataAccess.enumDBType.SQLCE, "Data Source =""" & My.Settings.CE_DB_Location & """;")
        Dim Sql As String
        Dim iRecords As Integer
        Dim sMobileDB As String = My.Settings.CE_DB_Location

        Try
            'Get Desktop Data
            Dim dsTags As DataSet
            Dim dsTools As DataSet

            Try
                ' The mobile database file is checked before anything is read or deleted, so a
                ' missing file leaves both databases untouched.
                If Not IO.File.Exists(My.Settings.CE_DB_Location) Then
                    MsgBox("Can't find the mobile database '" & My.Settings.CE_DB_Location & "'.  Can not synch handheld.")
                    Exit Sub
                End If

                picWait.Visible = True
                Me.Text = "Retrieving Records..."
                ' The four steps here are the two desktop reads and the two mobile deletes.
                pbStatus.Maximum = 4
                pbStatus.Value = 0

                ' Both desktop tables are read before any mobile rows are deleted, so a failed
                ' read leaves the existing mobile data as it was.
                Sql = "Select * from TagAssoc"
                dsTags = DesktopDA.ExecuteQuery(Sql)
                pbStatus.Value += 1
            Catch ex As Exception
                Throw New Exception("Error getting Tag information", ex)
            End Try

            Try
                Sql = "Select * from Tools"
                dsTools = DesktopDA.ExecuteQuery(Sql)
                pbStatus.Value += 1
            Catch ex As Exception
                Throw New Exception("Error getting Tool information", ex)
            End Try

            'Delete Mobile Tables
            Try
                Me.Text = "Deleting Old Records"
                Sql = "Delete from TagAssoc"
                iRecords = HandHeldDA.ExecuteNonQuery(Sql)
                pbStatus.Value += 1

                Sql = "Delete from Tools"
                HandHeldDA.ExecuteNonQuery(Sql)
                pbStatus.Value += 1


                Me.Text = "Creating Mobile Tables"
                pbStatus.Value = 0
                ' The bar is reset for the insert phase: one step per tag row, plus one spare.
                pbStatus.Maximum = dsTags.Tables(0).Rows.Count + 1
                For Each row As DataRow In dsTags.Tables(0).Rows
                    Sql = "Insert into TagAssoc (TagID, AssetType, AssetID) Values ('" & SqlText(row("TagID")) & "', '" & SqlText(row("AssetType")) & "', '" & SqlText(row("AssetID")) & "')"

                    iRecords = HandHeldDA.ExecuteNonQuery(Sql)
                    pbStatus.Value += 1
                    If iRecords <> 1 Then
                        Application.DoEvents()
                    End If
                Next

                pbStatus.Value = 0
                pbStatus.Maximum = dsTools.Tables(0).Rows.Count

                For Each row As DataRow In dsTools.Tables(0).Rows
                    ' The values go in as parameters, so an empty date is NULL and a date keeps
                    ' its type.
                    Sql = "Insert into Tools (ToolID, Description, SerialNumber, CatID, MFRName, MFRPart, LastCalDate, CalDueDate, InServiceDate, OutServiceDate, MaxComRating, MaxComCategory, SAMM_ID, SAMM_Status, ShelfLife, RecordLastUpdated, ToolRemoved) Values (" & _
                          "@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16)"
                    ' The row values are passed in the same order as the @p0 to @p16 placeholders.
                    ' Column names are looked up in the DataRow, which ignores case, so spellings
                    ' such as InServiceDAte still find their columns.
                    iRecords = HandHeldDA.ExecuteNonQuery(Sql, _
                          row("ToolID"), _
                          row("Description"), _
                          row("SerialNumber"), _
                          row("CatID"), _
                          row("MFRName"), _
                          row("MFRPart"), _
                          row("LastCalDate"), _
                          row("CalDueDate"), _
                          row("InServiceDAte"), _
                          row("OutServiceDAte"), _
                          row("MaxComRating"), _
                          row("MaxComCategory"), _
                          row("SAMM_ID"), _
                          row("Samm_Status"), _
                          row("ShelfLife"), _
                          row("REcordLastUpdated"), _
                          row("ToolRemoved"))
                    pbStatus.Value += 1
                    Application.DoEvents()
                Next

            Catch ex As Exception
                Throw New Exception("Error Creating Mobile tables", ex)
            End Try

            'Move mobile Database
            Me.Text = "Transfering Data to Handheld"
            picWait.Visible = True
            Dim FilesToDelete As New List(Of String)
            Dim FilesToCopy As List(Of String)
            Dim hhFile As String
            Dim asManager As NapexCommon.ActiveSyncManager

            asManager = NapexCommon.ActiveSyncManager.GetInstance

            ' The file is sent with the second argument False, which is the same value used for
            ' the desktop copies below.
            hhFile = asManager.CopyFileToHandHeld(My.Settings.CE_DB_Location, False)

            FilesToCopy = asManager.ListHHFiles

            ' Every file the handheld lists is copied to the desktop first. The name returned by
            ' each copy is collected, and deletion starts only after all copies are done.
            For Each filename As String In FilesToCopy
                FilesToDelete.Add(asManager.CopyFileToDesktop(filename, False))
            Next
            For Each filename As String In FilesToDelete
                asManager.DeleteFileFromHandHeld(filename)
            Next

            MsgBox("Handheld device is now synchronized", MsgBoxStyle.Information)
            Me.Close()
        Catch ex As Exception
            ' Errors wrapped by the steps above keep the original exception as InnerException.
            ' getFullErrorMessage receives that whole chain.
            MessageBox.Show("Error while synchronizing handheld device.  " & NapexCommon.Utilities.getFullErrorMessage(ex))
        End Try

    End Sub
End Class
