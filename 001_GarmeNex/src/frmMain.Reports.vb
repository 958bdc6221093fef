' Partial frmMain code for the handheld sync, the tool photo preview, the check-in/out context
' menu, work-group tab navigation and a set of HTML reports. The sync handler pulls tools from
' DBMgr and keeps only those with a usable tag. It serializes them to an XML file beside the
' executable and copies that file through the ActiveSyncManager instance. Each report handler
' queries DBMgr, starts its page with GetHTMLHeading, appends one encoded table row per record and
' shows the finished string modally in frmWebBrowser. The photo handlers share the frmBigShot
' field, which hover and click set and mouse-leave closes and clears.
Imports RenleTro.Logger
Imports NapexCommon
Imports RenleTro.RFID
Imports EID = RenleTro.RFID.ISO15693
Imports RenleTro.RFID.DalmeLix
Imports RenleTro.FTDI
Imports System.Xml.Serialization
Imports System.Xml
Imports System.IO
Imports RenleTro.Utilities

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "HandHeldFiles"

    ''' <summary>
    ''' The XML is fully written and closed before the device check, so a missing device still
    ''' leaves a fresh file on disk but copies nothing. Any exception, including the one rethrown
    ''' from serialization, reaches the outer Catch, which shows it and logs it.
    ''' </summary>
    Private Sub SyncHandheldToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SyncHandheldToolStripMenuItem.Click
        Dim ToolList As List(Of ToolRecord) = Nothing
        Dim TaggedTools As List(Of ToolRecord)
        ' Fixed file name next to the executable; the copy call later refers to the same file by
        ' its bare name.
        Dim FILENAME As String = My.Application.Info.DirectoryPath & "\FMEXMLTOOLS.xml"
        ' Created before the Try so the Finally can close it on every path. XmlWriter.Create
        ' overwrites any file already at this path, so each sync replaces the previous export.
        Dim wr As XmlWriter = Xml.XmlWriter.Create(FILENAME)
        Dim SER = New Xml.Serialization.XmlSerializer(GetType(List(Of ToolRecord)))
        Try
            ' The BeginDate setting bounds the query and is passed as its full ToString text.
            ToolList = DBMgr.GetAllTools(My.Settings.BeginDate.ToString)
            AppLogger.LogMsgUncond(LogLevel.Info, "Starting HH Sync - Got All Tools from Database")
            ' now that we have a list.  Lets cycle thru them and create a new list objects with no TagID
            ' those are manual entries for tools and Items in a zone
            ' we don't want to copy those to the Handheld
            If Not ToolList Is Nothing Then
                ' If GetAllTools returns Nothing, this block is skipped and the handler ends with
                ' no message and no copy.
                TaggedTools = New List(Of ToolRecord)
                For Each tool In ToolList
                    ' VB string comparison treats a Nothing TagID as equal to "", so null and
                    ' empty tags are both skipped before StartsWith is reached. For example "MV12"
                    ' and "MAN7" are dropped while "E00401" is kept, and the kept tools stay in
                    ' ToolList order.
                    If Not tool.TagID = "" Then
                        If Not (tool.TagID.StartsWith("MV") OrElse tool.TagID.StartsWith("MAN")) Then
                            TaggedTools.Add(tool)
                        End If
                    End If
                Next

                ' found a VS bug that crashes VS.  If there is a bad MSG to log .. it crashes when you try to show it.
                AppLogger.LogMsgUncond(LogLevel.Info, "Starting to Serialize tools to XML", My.Application.Info.DirectoryPath & "\FMEXMLTOOLS.xml")
                Try
                    ' A serialization failure is logged and ends the sync with its message; nothing
                    ' is copied to the device.
                    SER.Serialize(wr, TaggedTools)
                    ' Closing here flushes the document to disk before the copy; the Finally also
                    ' calls Close.
                    wr.Close()
                Catch ex As Exception
                    AppLogger.LogMsg(LogLevel.Err, getFullErrorMessage(ex))
                    Throw
                End Try
                ' at this point we have our XML file to send to the HH 
                mAsyncManager = ActiveSyncManager.GetInstance
                ' Exit Sub here still runs the Finally that closes the writer.
                If Not mAsyncManager.IsDevicePresent Then
                    MsgBox("Device is not Connected.  Please connect and try again")
                    Exit Sub
                End If
                AppLogger.LogMsgUncond(LogLevel.Info, "Sending file to Handheld:  " & My.Application.Info.DirectoryPath & "\")
                ' An empty string from CopyFileToHandHeld is read as failure; any other return
                ' value counts as success.
                If mAsyncManager.CopyFileToHandHeld("FMEXMLTOOLS.xml", False) = "" Then
                    ' something bad happened
                    AppLogger.LogMsgUncond(LogLevel.Err, "File Not copied to Handheld:  " & FILENAME)
                    MsgBox("File was not copied to handheld")
                Else  ' looks all is good
                    ' The count is of TaggedTools, so it excludes untagged and prefixed records
                    ' that were read from the database.
                    AppLogger.LogMsgUncond(LogLevel.Info, TaggedTools.Count.ToString & " tools sent to handheld")
                    MsgBox(TaggedTools.Count.ToString & " tools sent to the handheld")
                End If
            End If
        Catch Ex As Exception
            MsgBox("There was an error serializing the tool record objects " & ControlChars.NewLine & getFullErrorMessage(Ex))
            AppLogger.LogMsgUncond(LogLevel.Err, "Error encountered:  {0}", getFullErrorMessage(Ex))
        Finally
            ' Closed on every path, so the file is not left open.
            wr.Close()
            wr = Nothing
        End Try

    End Sub
#End Region

#Region "pic"

    Private Sub picTool_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picTool.MouseHover
        Try
            ' Nothing compares equal to "" in VB, so a picture box with no image location opens no
            ' preview.
            If Not picTool.ImageLocation = "" Then
                ' The new form is kept in frmBigShot so that picTool_MouseLeave can close it.
                frmBigShot = New frmShowPhotoLarge(picTool.ImageLocation)

                frmBigShot.Show()

            End If
        Catch ex As Exception


        End Try
    End Sub

    Private Sub picTool_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picTool.MouseLeave
        Try
            If Not frmBigShot Is Nothing Then
                ' Clearing the field after Close makes a later MouseLeave do nothing until hover
                ' or click sets it again.
                frmBigShot.Close()
                frmBigShot = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub picTool_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picTool.Click
        Try
            If Not picTool.ImageLocation = "" Then
                ' Same path as the hover handler; a preview opened by a click is also closed by
                ' the next MouseLeave.
                frmBigShot = New frmShowPhotoLarge(picTool.ImageLocation)

                frmBigShot.Show()

            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "ContextMenu"

    Private Sub lvCheckInOut_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvCheckInOut.MouseLeave
        Try

        Catch ex As Exception


        End Try
    End Sub

    Private Sub lvCheckInOut_MouseOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvCheckInOut.MouseMove

    End Sub

    Private Sub lvCheckInOut_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvCheckInOut.MouseUp
        ' Only the right button opens the menu. e.Location is in lvCheckInOut's client
        ' coordinates, which is what Show expects when the list view is passed as the control.
        If e.Button = Windows.Forms.MouseButtons.Right Then

            cmsCheckInOut.Show(lvCheckInOut, e.Location)

        End If
    End Sub


    Private Sub LVMouseOver(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub

    Private Sub LVMouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs)


    End Sub

#Region "RFIDSearchStuff"

#End Region

#End Region


    Private Sub btnViewAllWorkGroups_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewAllWorkGroups.Click
        Try
            ' Tab titles are matched case-insensitively against the literal; if no tab has that
            ' title, nothing happens and no message is shown.
            For Each tp As TabPage In tcMain.TabPages
                If tp.Text.ToUpper = "ALL WORK GROUPS" Then
                    tcMain.SelectedTab = tp

                    Exit Sub
                End If
            Next
        Catch ex As Exception
            tsslMessage.Text = ex.Message
        End Try

    End Sub
    Private Sub btnViewSpecificWorkGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewSpecificWorkGroup.Click

        Try
            ' InputBox returns an empty string when cancelled, so a cancelled prompt falls through
            ' to the "Can't find" message unless some tab has an empty title.
            Dim workgroup As String = InputBox("Enter or scan the Work Package that you would like to View", "Enter Work Package")

            For Each tp As TabPage In tcMain.TabPages
                ' Both sides are upper-cased, so typing "wp-12" selects a tab titled "WP-12".
                If tp.Text.ToUpper = workgroup.ToUpper Then
                    tcMain.SelectedTab = tp

                    Exit Sub
                End If
            Next
            MsgBox("Can't find WorkGroup " & workgroup)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub

    Private Sub ItemsLeftInZoneToolStripMenuItem_Click( _
        ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles ItemsLeftInZoneToolStripMenuItem.Click

        Dim heading As String = ""
        Dim tr As String = ""

        Dim oReport As frmWebBrowser = Nothing
        Try

            heading = GetHTMLHeading("Consumed Items")

            ' The page is this heading followed by the rows collected in tr. Now.ToString uses the
            ' current culture's date format.
            heading &= "<body><div></div align=""center""><h1 >Items left in Zone</h1><p><b>Date:  " & Now.ToString & "</b></p><table class = stat>" & _
                "<tr align=""center""> <td><b> Item Description </td> <td><b> Tool ID</td> <td><b> TagID </td> " & _
                "<td><b> Date Checked IN </td> <td><b> Checked In By </td> <td><b> Remarks </b></td></tr>"

            ' Rows appear in the order the query returns them; an empty list yields a table with
            ' only the header row.
            Dim ItemsLeft As List(Of ToolRecord) = Globals.DBMgr.GetConsumedItemsForZone(Globals.CurrentZone)
            For Each item In ItemsLeft
                ' Text fields pass through HtmlText, while LastSeenDateTime is concatenated as-is.
                ' LastUser is dereferenced, so a record without one throws and the whole report
                ' ends in the MsgBox below.
                tr &= "<TR><td> " & HtmlText(item.Description) & "</td><td> " & HtmlText(item.ToolId) & "</td><td> " & HtmlText(item.TagID) & _
                   "</td><td> " & item.LastSeenDateTime & "</td><td> " & HtmlText(item.LastUser.FirstName) & " " & HtmlText(item.LastUser.LastName) & _
                    "</td><td> " & HtmlText(item.Remarks) & "</td></tr>"

            Next

            tr &= "</table></body></html>"

            oReport = New frmWebBrowser(heading & tr, "Consumed Items")
            ' ShowDialog blocks until the report window is closed.
            oReport.ShowDialog()
        Catch ex As Exception
            MsgBox(getFullErrorMessage(ex))
            Exit Sub
        End Try

    End Sub

    Private Sub ItemsCheckedInToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ItemsCheckedInToolStripMenuItem.Click

        Dim heading As String = ""
        Dim tr As String = ""

        Dim oReport As frmWebBrowser = Nothing
        Try

            ' In this report the heading is built directly into tr rather than into the separate
            ' heading variable.
            Dim Tools As List(Of ToolRecord) = Globals.DBMgr.GetAllItemsInZone(Globals.CurrentZone)
            tr = GetHTMLHeading("All Items Checked In")

            tr &= "<body><div></div align=""center""><h1 >All Items Checked Into Zone</h1><p><b>Date:  " & Now.ToString & "</b></p><table class = stat>" & _
                "<tr align=""center""> <td><b> Item Description </td> <td><b> WorkGroup </td> " & _
                "<td><b> Remarks </td> <td><b> Date Checked IN </td> <td><b> Checked In By </td> <td><b> QTY </b></td></tr>"

            For Each item In Tools
                ' Quantities below 1 are shown as 1, so 0 or -3 prints as 1. The change is made on
                ' the record object in memory, not in the database.
                If item.Quantity < 1 Then item.Quantity = 1
                tr &= "<TR><td> " & HtmlText(item.Description) & "</td><td> " & HtmlText(item.CurrentWorkGroup) & "</td><td> " & HtmlText(item.Remarks) & _
                   "</td><td> " & item.LastSeenDateTime & "</td><td> " & HtmlText(item.LastUser.ToString) & "</td><td> " & item.Quantity.ToString & "</td></tr>"

            Next

            tr &= "</table></body></html>"

            oReport = New frmWebBrowser(tr, "Items in Zone")
            oReport.ShowDialog()
        Catch ex As Exception
            MsgBox(getFullErrorMessage(ex))
            Exit Sub
        End Try

    End Sub

    Private Sub HistoryToolStripMenuItem_Click(ByVal sender As System.Object,
                                                ByVal e As System.EventArgs) Handles HistoryToolStripMenuItem.Click

        Dim heading As String = ""
        Dim tr As String = ""
        Dim in_out As String

        Dim oReport As frmWebBrowser = Nothing
        Try

            ' One ActivityRecord per row, listed in the order the query returns them.
            Dim Tools As List(Of ActivityRecord) = Globals.DBMgr.GetHistory(Globals.CurrentZone)
            heading = GetHTMLHeading("Left In The Zone")
            ' in_out is reset only here, outside the loop. A row whose ActionCode is neither "I"
            ' nor "O" shows the value left by the previous row, or an empty cell on the first row.
            in_out = ""

            heading &= "<body><div></div align=""center""><h1> FENROZA Zone History History </h1><p><b>Date:  " & Now.ToString & _
                                                   "</b></p><table class = stat>" & _
                                                   "<tr align=""center""> <td><b> Item ID # </td> <td><b> Item Description </td> " & _
                                                   "<td><b> WorkGroup </td> <td><b> Action </td> <td><b> Remarks </td> " & _
                                                   "<td><b> Employee</td> <td><b> Date and Time</td><td><b> QTY </b></td></tr>"

            For Each act In Tools
                ' Each row has its own Try. A failing row, for example one whose ToolRec is
                ' Nothing, is skipped with a status-bar message, and the rest of the report is
                ' still built.
                Try
                    If act.ActionCode = "I" Then
                        in_out = "IN"
                    End If
                    If act.ActionCode = "O" Then
                        in_out = "OUT"
                    End If
                    ' Same clamp as the other reports: any quantity below 1 is shown as 1.
                    If act.Quantity < 1 Then act.Quantity = 1
                    tr &= "<TR><td>" & HtmlText(act.ToolRec.ToolId) & "</td><td> " & HtmlText(act.ToolRec.Description) & "</td><td> " & HtmlText(act.WorkGroup) &
                                        "</td><td> " & in_out & "</td><td> " & HtmlText(act.Remarks) & _
                                        "</td><td> " & HtmlText(act.FirstName + " " + act.LastName) & _
                                        "</td><td> " & act.Timestamp & "</td><td> " & act.Quantity.ToString & "</td></tr>"

                Catch ex As Exception
                    tsslMessage.Text = ("Error adding item.  " & ex.Message)
                End Try

            Next

            tr &= "</table></body></html>"

            oReport = New frmWebBrowser(heading & tr, "Items in Zone")
            oReport.ShowDialog()
        Catch ex As Exception
            MsgBox(getFullErrorMessage(ex))
            Exit Sub
        End Try
    End Sub

    Private Sub ExceptionLogToolStripMenuItem_Click(ByVal sender As System.Object,
                                                    ByVal e As System.EventArgs) Handles ExceptionLogToolStripMenuItem.Click

        Dim ExceptionLog As List(Of ActivityRecord)

        Dim heading As String = ""
        Dim tr As String = ""

        Dim oReport As frmWebBrowser = Nothing
        Try

            ' GetFENROZAExceptions takes no zone, so the current zone appears only in the heading and
            ' does not filter the rows.
            ExceptionLog = Globals.DBMgr.GetFENROZAExceptions
            heading = GetHTMLHeading("Exception Log")

            ' The zone name goes through HtmlText. The date uses ToLongDateString, so no time of
            ' day is shown.
            heading &= "<body><h1><b>FENROZA Zone History </h1><p> " & HtmlText(Globals.CurrentZone) & _
                                                    "</b></p><p><b>Date:  " & Now.ToLongDateString & _
                                                   "</b></p><table Class = stat>  <td><b> Item Description </td> <td><b> Zone </td> " & _
                                                   "<td><b> WorkGroup </td> <td><b> Date </b></td> <td><b> Remarks </td> <td><b> Employee </td> </tr>"

            ' No per-row Try here, so one failing row ends the whole report in the outer Catch.
            For Each act In ExceptionLog
                If act.Quantity < 1 Then act.Quantity = 1
                tr &= "<TR><td> " & HtmlText(act.ToolRec.Description) & "</td><td> " & HtmlText(act.Zone) & "</td><td> " & HtmlText(act.WorkGroup) & _
                            "</td><td> " & act.Timestamp.ToString & "</td><td> " & HtmlText(act.Remarks) & _
                            "</td><td> " & HtmlText(act.FirstName + " " + act.LastName) & "</td></tr>"
            Next

            tr &= "</table></body></html>"

            oReport = New frmWebBrowser(heading & tr, "Items in Zone")
            oReport.ShowDialog()
        Catch ex As Exception
            MsgBox(getFullErrorMessage(ex))
            Exit Sub
        End Try

    End Sub
    Private Sub ReportDatesMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReportDatesMenuItem.Click

        Dim oChild As New frmReportDates
        Try
            ' The dialog is shown modally; this handler reads nothing back from it.
            oChild.ShowDialog()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

#Region "helperfunctionsForReports"

    ''' <summary>
    ''' Title is inserted without encoding, and every caller here passes a fixed literal. The
    ''' returned text ends after &lt;/head&gt;, so each caller appends its own body, table and
    ''' closing tags. The table.stat rule styles the report tables, which all callers mark with
    ''' class stat.
    ''' </summary>
    Private Function GetHTMLHeading(Title As String) As String
        Return "<!DOCTYPE html PUBLIC -//W3C//DTD XHTML 1.1//EN " & _
                    "http://www.w3.org/TR/xhtml11/DTD/xhtml11.dtd>" & _
                        "<html><head><title>" & Title & "</title><style type=""text/css"">" & _
                            "h1 {font-size:40px;} " & _
                        "h1.sansserif{font-family:Arial,Helvetica,sans-serif;}" & _
                        "h2 {font-size:30px;} " & _
                        "p {font-size:14px;} " & _
                        "table.stat th, table.stat td {font-size : 77%;font-family : ""Myriad Web"",Verdana,Helvetica,Arial,sans-serif;background : #efe none; color : #630; }" & _
                        "</style></head>"

    End Function

    ''' <summary>
    ''' WebUtility.HtmlEncode escapes characters such as &lt;, &gt; and &amp;, so "A&amp;B
    ''' &lt;x&gt;" renders as literal text. A Nothing value gives Nothing, which concatenates as an
    ''' empty cell.
    ''' </summary>
    Private Function HtmlText(value As String) As String
        Return System.Net.WebUtility.HtmlEncode(value)
    End Function

#End Region

    Private Sub AllItemsAllZonesMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllItemsAllZonesMenuItem.Click
        Dim Tools As List(Of ToolRecord)

        Dim heading As String = ""

        Dim oReport As frmWebBrowser = Nothing
        Try

            ' Unlike the sync, BeginDate is passed here as a short date string. The rows cover
            ' every zone, so CurrentZone is not consulted.
            Tools = DBMgr.GetAllTools(My.Settings.BeginDate.ToShortDateString)
            heading = GetHTMLHeading("All Items All Zones")

            heading &= "<body><div></div align=""center""><h1 >All Items - All Zones </h1><p><b>Date:  " & Now.ToString & _
                                                    "</b></p><table class = stat>" & _
                                                    "<tr align=""center""> <td><b>Item Description </td> <td><b> Zone </td> " & _
                                                    "<td><b> WorkGroup </td> <td><b> Last SeenDate </td> <td><b> Last User </td> <td><b> QTY </b></td></tr>"

            ' Rows are appended to heading, which ends up holding the whole page.
            For Each tr_obj In Tools
                If tr_obj.Quantity < 1 Then tr_obj.Quantity = 1
                heading &= "<TR><td> " & HtmlText(tr_obj.Description) & "</td><td> " & HtmlText(tr_obj.CurrentZone) & "</td><td> " & HtmlText(tr_obj.CurrentWorkGroup) & _
                    "</td><td> " & tr_obj.LastSeenDateTime & "</td><td> " & HtmlText(tr_obj.LastUser.ToString) & "</td><td> " & tr_obj.Quantity.ToString & "</td></TR>"

            Next

            heading &= "</Table></html>"

            oReport = New frmWebBrowser(heading, "All Items All Zones")
            oReport.ShowDialog()
        Catch ex As Exception
            MsgBox(getFullErrorMessage(ex))
            Exit Sub
        End Try
    End Sub
    Private Sub TimeInZoneByEmployeeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimeInZoneByEmployeeToolStripMenuItem.Click

        Dim ids As List(Of String) = Nothing
        Dim workers As New List(Of EmployeeRecord)
        Dim heading As String = ""
        Dim report As frmWebBrowser = Nothing

        Try


            ' The report needs a selected zone to run, but the zone is not passed to the queries
            ' below.
            If CurrentZone = "" Then
                MsgBox("Please select a zone to continue")
                Exit Sub
            End If
            heading = GetHTMLHeading("Time in Zone By Employee")

            heading &= "<body><div></div align=""center""><h1 >Time in Zone</h1><p><b>Date:  " & Now.ToString & _
                                                    "</b></p><table class = stat>" & _
                                                    "<tr align=""center""> <td><b>Employee</td> <td><b> Zone </td> " & _
                                                    "<td><b> Work Package</td> <td><b>Time In</td> <td><b></td> <td><b></b></td></tr>"
            ' GetWorkerTimeInZone is called once per employee ID, so the number of queries grows
            ' with the number of employees. No row is filtered out here.
            ids = DBMgr.GetAllEmployeeIDs
            For Each id As String In ids
                workers.Add(DBMgr.GetWorkerTimeInZone(id))

            Next
            For Each emp As EmployeeRecord In workers
                ' MinutesInZone is printed as a raw number of minutes under the Time In column.
                heading &= "<tr><td> " & HtmlText(emp.FullName) & "</td><td>" & HtmlText(emp.CurrentZone) & "</td><td>" & HtmlText(emp.CurrentWorkGroup) & "</td><td> " & emp.MinutesInZone.ToString & "</td><td> </td>"
            Next
            heading &= "</Table></html>"

            report = New frmWebBrowser(heading, "All Items All Zones")

            ' Modal, like the other reports; the handler returns once the window is closed.
            report.ShowDialog()

        Catch ex As Exception
            MsgBox("Error creating report:  " & getFullErrorMessage(ex))

        End Try

    End Sub

End Class 'frmMain
