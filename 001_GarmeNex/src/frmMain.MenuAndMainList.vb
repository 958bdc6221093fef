' Handles the main form's report, backup and help menu commands, plus double-click editing and
' photo previews on the main tool list. The work-group report adds up each employee's minutes in
' zone for each work group and shows the HTML in a browser dialog. Clicking or hovering over a
' list row opens a large photo of that row's tool and stores the window in the shared frmBigShot
' field. tmrClosePhoto closes the photo on its tick and clears the field, which lets the next
' preview open.
Imports NapexCommon
Imports System.IO
Imports System.IO.Ports
Imports System.Threading
Imports System.Windows.Forms
Imports System.Drawing
Imports RenleTro.RFID.ISO15693
Imports RenleTro.RFID.NXP


Imports System.Threading.Thread


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


#Region "Reports"
    ''' <summary>
    ''' Requires a selected zone and loads work groups into AllWorkGroups on first use. It then
    ''' builds an HTML table with one row per work group; any failure is shown in a message box
    ''' instead of being raised.
    ''' </summary>
    Private Sub TimeInZoneByWorkGroupToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimeInZoneByWorkGroupToolStripMenuItem.Click
        Dim AllEmpRecs As New List(Of EmployeeRecord)
        Dim report As String = ""
        Dim cellText As New List(Of KeyValuePair(Of String, String))
        Dim frmWeb As frmWebBrowser = Nothing
        Dim TimeInZoneByWorkGroup As Hashtable
        Dim AllEmpIDs As List(Of String) = Nothing
        Try
            If CurrentZone = "" Then
                MsgBox("Please select a zone to continue")
                Return
            Else
                If AllWorkGroups Is Nothing Then
                    DBMgr.GetWorkGroups(AllWorkGroups)
                End If
                report = GetHTMLHeading("Time in Zone By Work Package")
                report += "<body><div></div align=""center""><h1 >Time in Zone</h1>" & _
                      "<p><b>Date:  " & Now.ToString & "</b></p>" & _
                      "<table class = stat>" & _
                      "<tr align=""center""> <td><b>Work Package" & _
                      "</td> <td><b>Time In Zone" & _
                      "</td> <td><b>" & _
                      "</td> <td><b></b></td></tr>"

                ' Makes one database call per employee ID to get that employee's current work
                ' group and minutes in zone.
                AllEmpIDs = DBMgr.GetAllEmployeeIDs
                For Each empID In AllEmpIDs
                    AllEmpRecs.Add(DBMgr.GetWorkerTimeInZone(empID))
                Next
                ' Keys are work groups and values are running totals; for example, employees in
                ' group A with 30 and 45 minutes give one row A = 75. Hashtable order is
                ' unspecified, so the rows come out unsorted.
                TimeInZoneByWorkGroup = New Hashtable
                For Each emp In AllEmpRecs
                    If Not TimeInZoneByWorkGroup.ContainsKey(emp.CurrentWorkGroup) Then
                        TimeInZoneByWorkGroup.Add(emp.CurrentWorkGroup, emp.MinutesInZone)
                    Else
                        TimeInZoneByWorkGroup(emp.CurrentWorkGroup) = CInt(TimeInZoneByWorkGroup(emp.CurrentWorkGroup)) + emp.MinutesInZone
                    End If
                Next
                For Each DEntry As DictionaryEntry In TimeInZoneByWorkGroup
                    report &= "<tr><td>" & DEntry.Key.ToString & "</td><td>" & DEntry.Value.ToString & "</td></tr>"
                Next
                report &= "</Table></html>"
                frmWeb = New frmWebBrowser(report, "All Items All Zones")
                frmWeb.ShowDialog()
            End If
        Catch ex As Exception
            MsgBox("Error creating report:  " & Utilities.getFullErrorMessage(ex))
        End Try
    End Sub
#End Region


#Region "Menu"
    Private Sub BackupSystemToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackupSystemToolStripMenuItem.Click
        Dim frmBU As frmBackUp
        Try
            frmBU = New frmBackUp
            frmBU.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub UsersGuideToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UsersGuideToolStripMenuItem.Click
        ' The guide is expected beside the executable; if it is missing, the user is shown the
        ' path to open it by hand.
        If IO.File.Exists(Application.StartupPath & "\GarmeNexUserGuide.pdf") = True Then
            ' Process.Start opens the guide with whatever program the shell associates with PDF
            ' files.
            Process.Start(Application.StartupPath & "\GarmeNexUserGuide.pdf")
        Else
            MsgBox("Can't find UserGuide  (" & Application.StartupPath & "\GarmeNexUserGuide.pdf.  You will have to open manually")
        End If
    End Sub

    Private Sub VideoTutorialsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VideoTutorialsToolStripMenuItem.Click
        Try
            ' Shown modeless, unlike the backup dialog, so the main form stays usable while the
            ' tutorials are open.
            Dim vidHelp As New frmVidHelp
            vidHelp.Show()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Each list row's Tag holds its ToolRecord. Only the first selected row is edited, and the
    ''' list is reloaded for CurrentWorkGroup after the modal editor closes so the changes appear.
    ''' </summary>
    Private Sub EditItemFromMainScreen(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvTemplate.DoubleClick
        Dim lvParent As ListView = sender
        Dim ItemRec As ToolRecord = Nothing
        If (lvParent.SelectedItems IsNot Nothing) AndAlso (lvParent.SelectedItems.Count > 0) Then
            ItemRec = lvParent.SelectedItems.Item(0).Tag
            Dim frmEditItemRec As New frmEditToolRecord(ItemRec)
            frmEditItemRec.ShowDialog()
            LoadWorkGroupRecords(CurrentWorkGroup)
        End If
    End Sub

    Private Sub lvTemplate_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles lvTemplate.Click
        ShowToolPicOnMainTemplate(Sender, e)
    End Sub
    Private Sub tpTemplate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tpTemplate.Click
        ShowToolPicOnMainTemplate(sender, e)
    End Sub

    Private Sub lvTemplate_MouseMove(ByVal Sender As Object, ByVal e As System.EventArgs) Handles lvTemplate.MouseMove
        Try

        Catch ex As Exception

        End Try
    End Sub

    Private Sub lvTemplate_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvTemplate.MouseHover
        Try
            ' Any error that escapes the preview is ignored here.
            ShowToolPicOnMainTemplate(sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub lvTemplate_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvTemplate.MouseLeave

    End Sub

    ''' <summary>
    ''' Opens at most one large photo at a time: while frmBigShot is set, further clicks and hovers
    ''' do nothing until the timer clears it.
    ''' </summary>
    Private Sub ShowToolPicOnMainTemplate(ByVal Sender As Object, ByVal e As System.EventArgs)
        ' A click on the tab page around the list has no list under it.
        Dim thisLV As ListView = TryCast(Sender, ListView)
        Dim MyPoint As New Point
        ' The position is taken relative to lvTemplate even when the sender is the tab page, since
        ' only list rows are looked up.
        MyPoint = lvTemplate.PointToClient(Control.MousePosition)
        Dim entry As System.Windows.Forms.ListViewItem
        Dim toolRec As ToolRecord
        Try
            If frmBigShot Is Nothing Then
                ' With the tab page as sender, thisLV is Nothing; the resulting error is
                ' swallowed, entry stays Nothing and no photo opens.
                Try
                    entry = thisLV.GetItemAt(MyPoint.X, MyPoint.Y)
                Catch ex As Exception

                End Try
                If entry IsNot Nothing Then
                    If entry.Tag IsNot Nothing Then
                        toolRec = entry.Tag
                    End If
                End If
                If toolRec IsNot Nothing Then
                    ' Only the first photo path is shown; a tool without photos opens nothing and
                    ' leaves the timer off.
                    If toolRec.PhotoFilePaths IsNot Nothing AndAlso toolRec.PhotoFilePaths.Count > 0 Then
                        frmBigShot = New frmShowPhotoLarge(toolRec.PhotoFilePaths(0))
                        ' Enabling the timer starts the countdown that closes this preview.
                        tmrClosePhoto.Enabled = True
                        frmBigShot.Show()
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub tmrClosePhoto_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrClosePhoto.Tick
        Try
            ' Disabling the timer first makes it fire once per preview, and clearing frmBigShot
            ' lets ShowToolPicOnMainTemplate open the next photo.
            Me.tmrClosePhoto.Enabled = False
            If frmBigShot IsNot Nothing Then
                frmBigShot.Close()
                frmBigShot = Nothing
            End If
        Catch ex As Exception
            Application.DoEvents()
        End Try
    End Sub


End Class
