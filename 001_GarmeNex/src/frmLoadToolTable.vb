''' <summary>
''' Refreshes the tool catalog from a tab-separated text file when the form loads, then closes the
''' form. LoadAllTools decides from DBMgr.CatIDLastUpdated whether a reload is due and parses each
''' line into a ToolRecord. It hands the list to LoadTable and then renames the file to .OLD, so a
''' later run no longer finds it under the configured name. LoadTable walks the list and advances
''' the progress bar. Errors reach the user as message boxes.
''' </summary>
Public Class frmLoadToolTable
    ''' <summary>
    ''' Finally restores the cursor and closes the form whether or not loading succeeded.
    ''' </summary>
    Private Sub frmLoadToolTable_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Cursor = Cursors.WaitCursor
        Try
            LoadAllTools()

        Catch ex As Exception
            MsgBox("Error loading tables:  " & ex.Message)
        Finally
            Me.Cursor = Cursors.Default
            Me.Close()
        End Try

    End Sub

    Private Sub LoadAllTools()
        Dim sr As System.IO.StreamReader = Nothing
        Dim tmpLine As String
        Dim items As String() = Nothing
        Dim tmpTool As ToolRecord
        Dim TRs As List(Of ToolRecord)
        Dim LastUpdated As Date
        Dim FName As String
        Dim FPath As String
        Dim bLoadTable As Boolean

        Try
            LastUpdated = DBMgr.CatIDLastUpdated
            ' A CatIDLastUpdated equal to Nothing is the default Date and is read as never loaded,
            ' so a reload follows. A reload also happens when the last update is more than a day
            ' old; otherwise nothing is read.
            If LastUpdated <> Nothing Then
                ' check to see if table updated in last day
                If LastUpdated < Now.AddDays(-1) Then
                    bLoadTable = True
                End If
            Else
                bLoadTable = True
            End If

            If bLoadTable Then
                FName = My.Settings.ToolFileName
                FPath = My.Settings.ToolFilePath

                ' parse the file
                If IO.File.Exists(FPath & "\" & FName) Then
                    sr = New IO.StreamReader(FPath & "\" & FName)
                    TRs = New List(Of ToolRecord)
                    Do While Not sr.EndOfStream
                        tmpLine = sr.ReadLine
                        ' Fields are in fixed order: UTC number, serial, CatID, manufacturer name
                        ' and part, four dates, rating, category, SAMM ID and status, shelf life,
                        ' description.
                        items = tmpLine.Split(vbTab)
                        ' Lines with fewer than 15 fields, such as a blank line, are skipped.
                        ' Fields beyond index 14 are ignored.
                        If items.Length > 14 Then
                            tmpTool = New ToolRecord
                            ' write to db
                            tmpTool.UTCNumber = items(0)
                            tmpTool.SerialNumber = items(1)
                            tmpTool.CatID = items(2)
                            tmpTool.MFRName = items(3)
                            tmpTool.MFRPart = items(4)

                            ' Unparsable dates become 01/01/1800 here, unlike the 01/01/1900
                            ' fallback ToolRecord uses when reading rows.
                            If IsDate(items(5)) Then
                                tmpTool.LastCalDate = CDate(items(5))
                            Else
                                tmpTool.LastCalDate = "01/01/1800"
                            End If

                            If IsDate(items(6)) Then
                                tmpTool.CalDueDate = CDate(items(6))
                            Else
                                tmpTool.CalDueDate = "01/01/1800"
                            End If

                            If IsDate(items(7)) Then
                                tmpTool.InServiceDate = CDate(items(7))
                            Else
                                tmpTool.InServiceDate = "01/01/1800"
                            End If

                            If IsDate(items(8)) Then
                                tmpTool.OutServiceDate = CDate(items(8))
                            Else
                                tmpTool.OutServiceDate = "01/01/1800"
                            End If


                            tmpTool.MaxComRating = items(9)
                            tmpTool.MaxComCategory = items(10)
                            tmpTool.SAMMId = items(11)
                            tmpTool.SAMMStatus = items(12)
                            tmpTool.ShelfLife = items(13)
                            tmpTool.Description = items(14)

                            TRs.Add(tmpTool)
                        End If
                    Loop
                    ' Closed before the file is renamed below.
                    sr.Close()

                    ' write to the Tool table
                    LoadTable(TRs)

                    ' rename the file
                    If IO.File.Exists(FPath & "\" & FName) Then
                        Try
                            If IO.File.Exists(FPath & "\" & FName.ToUpper.Replace(".TXT", ".OLD")) Then
                                IO.File.Delete(FPath & "\" & FName.ToUpper.Replace(".TXT", ".OLD"))
                            End If
                            ' Uses the upper-cased name, so tools.txt becomes TOOLS.OLD. Any
                            ' existing .OLD file is deleted first because File.Move fails when the
                            ' target exists. If LoadTable threw, this step is skipped and the file
                            ' stays for the next load.
                            IO.File.Move(FPath & "\" & FName, FPath & "\" & FName.ToUpper.Replace(".TXT", ".OLD"))
                        Catch ex As Exception
                            MsgBox("Error deleting the tool file")
                        End Try
                    End If

                End If
            End If
        Catch ex As Exception
            MsgBox("Error loading Tool Tables: " & Utilities.getFullErrorMessage(ex))
        Finally
            ' Closes the reader again in case an exception came before the earlier Close.
            If sr IsNot Nothing Then
                sr.Close()
            End If
            sr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' DoEvents after each record lets the progress bar repaint while the loop runs on the UI
    ''' thread. Only records DBMgr.ToolExists reports as absent go to LoadCatIDTable. An exception
    ''' from that call is swallowed so the next record is still processed.
    ''' </summary>
    Private Sub LoadTable(TRs As List(Of ToolRecord))
        Dim bExistsInTool As Boolean
        Dim bCatIDUpdated As Boolean
        Try
            Me.pbStatus.Maximum = TRs.Count
            Me.pbStatus.Value = 0
            For Each oTR As ToolRecord In TRs

                bExistsInTool = DBMgr.ToolExists(oTR.ToolId)

                If bExistsInTool = False Then
                    Try
                        ' load catid table
                        bCatIDUpdated = DBMgr.LoadCatIDTable(oTR)
                    Catch ex As Exception

                    End Try

                End If
                Me.pbStatus.Value += 1

                Application.DoEvents()
            Next

        Catch ex As Exception
            ' Other errors are rethrown, wrapped with this method's name, to the message box in
            ' LoadAllTools.
            Throw New Exception("Error in " & New System.Diagnostics.StackFrame().GetMethod().Name & "().", ex)
        End Try
    End Sub


End Class
