' Runs the check-in and check-out work of the main form. It fills the work-group list and the
' session list from the database, and it moves the shared Globals.CurrentState through badge,
' check-in, check-out, tag initialisation and decommission modes. The button handlers first check
' the zone and the employee, then set the state and enable the reader. Each tag read comes in
' through sysmgr_HandleTagRead, is moved onto the UI thread and is handled by HandleTagRead
' according to that state. Every list row keeps its ToolRecord in Tag, and later tag reads compare
' and update it. UpdateS002State shows reader status changes in the status strip.
Option Explicit On
Option Strict On

Imports System.Threading
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports RenleTro.Element
Imports RenleTro.Logger
Imports NapexCommon
Imports WebCam_Capture
Imports RenleTro.RFID.NXP
Imports RenleTro.RFID.ISO15693
Imports RenleTro.RFID.DalmeLix
Imports RenleTro.FTDI
Imports RenleTro.RFID.DalmeLix.S002
Imports System.Media

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Member Variables"

#End Region


#Region "ListView Manipulation"

    ''' <summary>
    ''' Rebuilds the list on the selected tab for one work group. "All Work Groups" loads every
    ''' checked-in item since the BeginDate setting, keeps only the current zone and places each row
    ''' under a header per work group. Any other name asks the database for that work group's
    ''' activity in the zone and shows it without groups. The lvTemplate control is reused as
    ''' lvMainView and added back to the tab at the end.
    ''' </summary>
    Private Sub LoadWorkGroupRecords(ByVal WorkGroup As String)
        Try
            Try

            Catch ex As Exception

            End Try
            ' With no database manager, the method only reports the problem. Turning tmrLastID off
            ' and on again restarts its interval, which the other handlers here also do before
            ' showing a message.
            If Globals.DBMgr Is Nothing Then
                tmrLastID.Enabled = False
                tmrLastID.Enabled = True
                tsslMessage.Text = "Can't load work groups.  DB Error"

                ShowNotification("DB Error", "Not able to load workgroups", ToolTipIcon.Error)
                Exit Sub
            End If

            ' The zone label is copied into the shared zone before any query, so both branches and
            ' later check-ins and check-outs filter by the zone the form shows.
            Globals.CurrentZone = lblZoneValue.Text
            Dim TempPage As TabPage = tcMain.SelectedTab
            ' Clearing the tab removes whatever list view it held. The same template object is
            ' then refilled and added back, so its old items must be cleared first.
            TempPage.Controls.Clear()   'Remove the listview that already exists
            Me.lvMainView = lvTemplate


            Me.lvMainView.Items.Clear()
            Dim ItemList As List(Of ToolRecord)
            If WorkGroup = "All Work Groups" Then
                ' The begin date is passed as a short date string, so its text follows the current
                ' culture's date format.
                ItemList = Globals.DBMgr.GetAllCheckedInItems(My.Settings.BeginDate.ToShortDateString)
                For Each Grp As String In Globals.AllWorkGroups
                    Me.lvMainView.Groups.Add(New ListViewGroup(Grp))
                Next
                For Each Itm As ToolRecord In ItemList
                    If Itm.CurrentZone = Globals.CurrentZone Then
                        ' Quantities below 1 are shown as 1. The change is made on the record
                        ' object itself, which then becomes the row's Tag.
                        If Itm.Quantity < 1 Then Itm.Quantity = 1
                        Dim LVI As ListViewItem = CreateListViewItem(Itm)

                        ' A row joins the group whose header text equals its work group. A row
                        ' with no matching header stays ungrouped, and if several headers match,
                        ' the last one wins.
                        For Each grp As ListViewGroup In Me.lvMainView.Groups
                            If grp.Header = Itm.CurrentWorkGroup Then
                                LVI.Group = grp
                            End If
                        Next


                        Me.lvMainView.Items.Add(LVI)
                    End If
                Next

            Else
                ' A Nothing result leaves the list empty, and the status line then reports 0
                ' items.
                ItemList = Globals.DBMgr.GetActivityInZone(WorkGroup, Globals.CurrentZone, My.Settings.BeginDate.ToShortDateString)
                Me.lvMainView.Groups.Clear()
                If ItemList IsNot Nothing Then
                    For Each Itm As ToolRecord In ItemList
                        If Itm.Quantity < 1 Then Itm.Quantity = 1
                        Dim LVI As ListViewItem = CreateListViewItem(Itm)

                        LVI.Tag = Itm
                        Me.lvMainView.Items.Add(LVI)
                    Next

                End If

            End If

            Me.lvMainView.Dock = DockStyle.Fill
            ' The control is named from the work group, for example "LVAll Work Groups".
            Me.lvMainView.Name = "LV" & WorkGroup
            TempPage.Controls.Add(lvMainView)
            Me.tsslMessage.Text = Me.lvMainView.Items.Count.ToString & " Items in the zone"
        Catch ex As Exception
            MsgBox(Utilities.getFullErrorMessage(ex))
        End Try
    End Sub

    ''' <summary>
    ''' Builds an eight-column row: tool ID, description, quantity, inspected, lanyard, last-seen
    ''' date, last user's full name and remarks. The two flags become "Yes" or "No". Any exception
    ''' is logged, and the function then falls off its end, which returns Nothing to the caller.
    ''' </summary>
    Private Function CreateListViewItem(ByVal TR As ToolRecord) As ListViewItem

        Dim inspectStr As String = "False"
        Dim lanyardStr As String = "False"

        Try
            If TR.Inspected Then
                inspectStr = "Yes"
            Else
                inspectStr = "No"
            End If

            If TR.Lanyard Then
                lanyardStr = "Yes"
            Else
                lanyardStr = "No"
            End If

            ' The placeholder is stored on the ToolRecord itself, so from then on the record
            ' carries "New Item New Item" as its last user's name.
            If TR.LastUser Is Nothing Then
                TR.LastUser = New EmployeeRecord("UnKnown", "New Item", "New Item", "UnKnown")
            End If

            Dim ListItm As ListViewItem
            If TR IsNot Nothing Then
                ListItm = New ListViewItem(New String() {TR.ToolID, TR.Description, TR.Quantity.ToString,
                                                         inspectStr, lanyardStr, TR.LastSeenDateTime.ToShortDateString, TR.LastUser.FirstName & " " & TR.LastUser.LastName, TR.Remarks})
            Else
                ListItm = New ListViewItem(New String() {"No Tool ID", "No description", TR.Quantity.ToString,
                                                         inspectStr, lanyardStr, TR.LastSeenDateTime.ToShortDateString, TR.LastUser.FirstName & " " & TR.LastUser.LastName, TR.Remarks})
            End If
            If TR.PhotoFilePaths IsNot Nothing Then
                ' A record with at least one photo path gets image 3 from the list view's image
                ' list. With no paths, the row keeps the default image.
                If TR.PhotoFilePaths.Count > 0 Then ListItm.ImageIndex = 3
            End If
            ListItm.Tag = TR
            Return ListItm
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.ERR, "Error creating listviewitem:  " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Appends a ToolRecord to the session list lvCheckInOut with the given background colour and
    ''' can select it. During check-in, the row shows the employee doing the check-in as last user.
    ''' Errors are shown in a message box rather than passed to the caller.
    ''' </summary>
    Private Sub AddRecordToCheckInOutListView(ByVal TR As ToolRecord, ByVal Clr As Color, Optional ByVal ItemSelected As Boolean = False)

        Dim ListItm As ListViewItem = Nothing
        Dim RecordOK As Boolean = True

        Try

            If TR IsNot Nothing Then
                If TR.Quantity < 1 Then TR.Quantity = 1
                If TR Is Nothing Then RecordOK = False
                'When checking in, the last user is the one checking in
                If Globals.CurrentUserCheckingInOut IsNot Nothing AndAlso Globals.CurrentState = Globals.AppState.CheckIn Then
                    ' The names are written onto the existing LastUser object rather than onto a
                    ' new one. Any other record that holds the same object shows the new names
                    ' too.
                    TR.LastUser.FirstName = Globals.CurrentUserCheckingInOut.FirstName
                    TR.LastUser.LastName = Globals.CurrentUserCheckingInOut.LastName
                End If

                ListItm = CreateListViewItem(TR)


            End If

            ListItm.BackColor = Clr

            'If the record isn't OK then flag it in red
            If Globals.CurrentState = Globals.AppState.CheckIn AndAlso Not RecordOK Then
                ListItm.BackColor = Color.Tomato
            End If

            ' The Tag holds the record, so HandleTagRead can later match rows by ToolId in the
            ' first column and read their checked-in quantity.
            ListItm.Tag = TR


            lvCheckInOut.Items.Add(ListItm)
            If ItemSelected Then
                ListItm.Selected = True
            End If
        Catch ex As Exception
            MsgBox("Error adding item to list:  " & ex.Message)
        End Try

    End Sub

#End Region


#Region "Check In/Check Out"

    ''' <summary>
    ''' Starts a check-out session. It requires a selected zone and a scanned badge, then sets
    ''' CheckOut and fills the session list with the zone's checked-in tools. The list is filled in
    ''' two passes, so tools whose last user is this employee come first in yellow. Other tools
    ''' follow in light steel blue if their tag ID begins with "MAN", otherwise in white. The reader
    ''' is enabled last, and a failure to enable it is ignored after pumping window messages.
    ''' </summary>
    Private Sub btnCheckOutTools_Click(sender As Object, e As EventArgs) Handles btnCheckOutTools.Click

        Try
            If Globals.CurrentZone = "" Then
                tmrLastID.Enabled = False
                tmrLastID.Enabled = True
                Me.tsslMessage.Text = "Please Select a Zone to Continue"
                ShowNotification("No Zone", "Please Select a Zone to Continue", ToolTipIcon.Info)
                Exit Sub
            End If

            ' Only the second assignment remains in effect, so the state is EmployeeBadge while
            ' ScanBadge runs. A tag read in that time goes to the badge branch of HandleTagRead,
            ' and the state becomes CheckOut only once an employee is found.
            Globals.CurrentState = Globals.AppState.CheckOut
            Globals.CurrentState = Globals.AppState.EmployeeBadge
            ' Clearing LastTagID stops HandleTagRead from discarding a badge that matches the
            ' previous read.
            LastTagID = 0

            Globals.CurrentUserCheckingInOut = ScanBadge(False, "")
            If Globals.CurrentUserCheckingInOut IsNot Nothing Then
                lblWorkerName.Text = Globals.CurrentUserCheckingInOut.ToString
                Globals.CurrentState = Globals.AppState.CheckOut
            Else
                tmrLastID.Enabled = False
                tmrLastID.Enabled = True
                Me.tsslMessage.Text = "Can't find Employee credentials"

                ShowNotification("??", "Can't find employee credentials", ToolTipIcon.Warning)
                Exit Sub
            End If

            ' The badge read left its own ID in LastTagID, so the value is cleared again. This way
            ' the first tool tag is not compared against the badge.
            LastTagID = 0
            Dim LocalTools As List(Of ToolRecord)


            'Populate the list with all tools that are checked in (or for this work group)
            If Globals.CurrentWorkGroup = "All Work Groups" Then
                LocalTools = Globals.DBMgr.GetAllCheckedInItems(My.Settings.BeginDate.ToShortDateString)
                ' That query is not filtered by zone, so the zone's tools are kept here, as in the
                ' main list.
                If LocalTools IsNot Nothing Then LocalTools = LocalTools.FindAll(Function(Tool) Tool.CurrentZone = Globals.CurrentZone)
            Else
                LocalTools = Globals.DBMgr.GetActivityInZone(Globals.CurrentWorkGroup, Globals.CurrentZone, My.Settings.BeginDate.ToShortDateString)

            End If
            SetCheckInOutPanel()
            If LocalTools IsNot Nothing Then


                'Load the listview.  Items that the emp has already checked out are highlighted
                For Each Tr As ToolRecord In LocalTools
                    ' A record with no last user gets its placeholder in CreateListViewItem.
                    If Tr.LastUser IsNot Nothing AndAlso Tr.LastUser.EmployeeId = Globals.CurrentUserCheckingInOut.EmployeeId Then
                        ' Yellow marks the tools this employee already holds.
                        AddRecordToCheckInOutListView(Tr, Color.Yellow, False)
                    End If
                Next
                For Each Tr As ToolRecord In LocalTools
                    If Tr.LastUser Is Nothing OrElse Tr.LastUser.EmployeeId <> Globals.CurrentUserCheckingInOut.EmployeeId Then
                        ' Tag IDs starting with "MAN" only change the row colour. They are handled
                        ' like any other row.
                        If Tr.TagID.StartsWith("MAN") Then
                            AddRecordToCheckInOutListView(Tr, Color.LightSteelBlue, False)
                        Else
                            AddRecordToCheckInOutListView(Tr, Color.White, False)
                        End If
                    End If
                Next

            End If
            Try
                SysMgr.EnableRFIDReader()
            Catch ex As Exception
                Application.DoEvents()
            End Try

        Catch ex As Exception
            MsgBox(Utilities.getFullErrorMessage(ex))
        End Try

    End Sub

    ''' <summary>
    ''' Starts a check-in session. If the UseWorkPackage setting is on, it asks for a work package
    ''' and either selects its tab or inserts it as a new work group and rebuilds the tabs. Then
    ''' come the zone check, the badge scan, the CheckIn state, the reader and the panel. The
    ''' session list itself is filled later, one tag at a time, by HandleTagRead.
    ''' </summary>
    Private Sub btnCheckInTools_Click(sender As Object, e As EventArgs) Handles btnCheckInTools.Click
        Try

            'Make sure the workgroup is filled in correctly
            If My.Settings.UseWorkPackage Then
                ' A cancelled prompt returns an empty string, and that empty string is then used
                ' as the work group name.
                Globals.CurrentWorkGroup = InputBox("Please enter or scan Work Package.  If there is no work package, just press 'OK'", "Enter Work Package", "Default")

                Dim found As Boolean = False
                'See if we have a tab that already has that work group - if so, select that tab
                For Each tp As TabPage In tcMain.TabPages
                    ' This search is case-sensitive, but the search after the insert is not. A
                    ' typed "pkg1" misses an existing "PKG1" tab here, so InsertWorkGroup is
                    ' called, and the second loop then selects "PKG1".
                    If tp.Text = Globals.CurrentWorkGroup Then
                        tcMain.SelectedTab = tp
                        found = True
                        Exit For
                    End If
                Next

                If Not found Then

                    ' SetWorkGroups selects a rebuilt tab, which changes CurrentWorkGroup.
                    Dim WorkPackage As String = Globals.CurrentWorkGroup
                    Globals.DBMgr.InsertWorkGroup(WorkPackage)
                    SetWorkGroups()
                    For Each tp As TabPage In tcMain.TabPages
                        If tp.Text.ToUpper = WorkPackage.ToUpper Then
                            tcMain.SelectedTab = tp
                            Exit For
                        End If
                    Next


                End If
            End If


            ' The zone is checked after the work package prompt. With no zone, the package may
            ' already have been inserted and selected before the method exits.
            If Globals.CurrentZone = "" Then
                tmrLastID.Enabled = False
                tmrLastID.Enabled = True
                Me.tsslMessage.Text = "Please Select a Zone to Continue"
                ShowNotification("No Zone", "Please Select a Zone to Continue", ToolTipIcon.Info)

                Exit Sub
            End If

            ' EmployeeBadge is in effect during ScanBadge, so a tag read then is handled as a
            ' badge, as in the check-out handler.
            Globals.CurrentState = Globals.AppState.EmployeeBadge
            Me.LastTagID = 0
            Globals.CurrentUserCheckingInOut = ScanBadge(False, "")

            If Globals.CurrentUserCheckingInOut Is Nothing Then
                tmrLastID.Enabled = False
                tmrLastID.Enabled = True
                Me.tsslMessage.Text = "Can't find employee credentials"

                ShowNotification("No Employee", "Can't find employee credentials", ToolTipIcon.Warning)
                Exit Sub
            Else
                Me.lblWorkerName.Text = Globals.CurrentUserCheckingInOut.ToString
            End If

            ' CheckIn is set only after an employee is found, so later tool reads are credited to
            ' that employee.
            Globals.CurrentState = Globals.AppState.CheckIn
            SysMgr.EnableRFIDReader()

            ' The badge's ID stored by HandleTagRead is cleared, so the first tool tag is not
            ' ignored as a repeat.
            Me.LastTagID = 0


            SetCheckInOutPanel()

            '============================================================================
            'Everything is OK at this point, we can check in
            '============================================================================

        Catch ex As Exception
            MsgBox(Utilities.getFullErrorMessage(ex), , "Error Checking In")
        End Try
    End Sub

#End Region

#Region "Tag Handling"

    ''' <summary>
    ''' Reader events can arrive on a thread other than the form's. In that case the method posts
    ''' itself with the same TagID through BeginInvoke and returns at once. HandleTagRead therefore
    ''' always runs on the UI thread, and the reader's thread does not wait for it.
    ''' </summary>
    Private Sub sysmgr_HandleTagRead(ByVal TagID As ULong)
        Try

            If Me.InvokeRequired Then
                Me.BeginInvoke(New SystemManager.TagReadDelegate(AddressOf sysmgr_HandleTagRead), New Object() {TagID})
                Exit Sub
            End If
            '-----------------------------------------------------------------------------------------------------
            'This is the main section of the code.  Here we handle a tag read base on several different things
            '
            '-----------------------------------------------------------------------------------------------------

            HandleTagRead(TagID)
        Catch ex As Exception
            MsgBox(ex.Message)

        End Try


    End Sub

    ''' <summary>
    ''' Handles one tag read: it drops an immediate repeat, beeps, shows the tag, turns the reader
    ''' off and acts on the current state. Branches that want the next tag turn the reader back on
    ''' themselves. Branches that open the detail fields leave it off. After the Select, the tag's
    ''' EAS bit is set, except on paths that leave early with Exit Sub.
    ''' </summary>
    Private Sub HandleTagRead(ByVal TagID As ULong)


        ' The tag is written as 16 uppercase hex digits with leading zeros. For example, a TagID
        ' of 255 becomes "00000000000000FF", and the database lookups below use this string.
        Dim TagStr As String = TagID.ToString("X16")
        Dim TR As ToolRecord = Nothing
        Dim EasError As Byte
        Dim TagAlreadyExists As Boolean = False
        Try


            ' Only a read equal to the one just before it is dropped, so the sequence A, B, A
            ' handles A twice. Callers set LastTagID to 0 when a repeat of the same tag must be
            ' accepted.
            If LastTagID = TagID Then
                Exit Sub
            End If
            LastTagID = TagID

            My.Computer.Audio.PlaySystemSound(SystemSounds.Exclamation)
            Me.lblTagID.Text = TagStr
            Me.tsslMessage.Text = "Tag Read"
            SysMgr.DisableRFIDReader()

            '================================
            'Globals.CurrentState logic
            '================================
            Select Case Globals.CurrentState
                Case Globals.AppState.EmployeeBadge

                    ' Badge mode: the tag is looked up as an employee.
                    Globals.CurrentUserCheckingInOut = Globals.DBMgr.LookUpEmployeeByTagID(TagStr)


                    If Globals.CurrentUserCheckingInOut Is Nothing Then
                        ' A tag that belongs to a tool is refused, and the reader goes back on to
                        ' wait for a real badge.
                        If Globals.DBMgr.ToolExists(TagStr, "") Then
                            Me.tsslMessage.Text = "This tag is for a tool, not a user"
                            ShowNotification("Wrong Tag Type", "This tag is for a tool, not a user", ToolTipIcon.Warning)
                            SysMgr.EnableRFIDReader()
                            Exit Sub
                        Else
                            If MsgBox("There is no user associated with tag " & TagStr & ".  Would you like to Create a New User?", MsgBoxStyle.YesNo, "Create New User?") = MsgBoxResult.Yes Then

                                ' The badge-wait window is hidden and closed before the name
                                ' prompts, so they are not covered by it.
                                If WaitForBadge IsNot Nothing Then
                                    WaitForBadge.Visible = False
                                    WaitForBadge.Close()

                                End If


                                Dim FirstName As String = InputBox("Enter User First Name", "First Name")
                                Dim LastName As String = InputBox("Enter the Last Name", "Last Name")
                                ' Both names must be non-empty. If either is empty, no employee is
                                ' inserted.
                                If Not FirstName = "" And Not LastName = "" Then
                                    ' The new employee gets a hash of the tag string as its ID,
                                    ' followed by the last name, the first name and the tag
                                    ' string.
                                    Dim Emp As New EmployeeRecord(Globals.GenerateMD5Hash(TagStr), LastName, FirstName, TagStr)
                                    Globals.DBMgr.InsertEmployee(Emp)
                                    'Now we try again
                                Else
                                    MsgBox("Employee Not Created.  Must have first and last names")

                                End If
                                ' The lookup runs again after the insert attempt. If nothing was
                                ' inserted, the current user stays Nothing.
                                Globals.CurrentUserCheckingInOut = Globals.DBMgr.LookUpEmployeeByTagID(TagStr)
                                If WaitForBadge IsNot Nothing Then WaitForBadge.Close()

                            Else
                                Globals.CurrentUserCheckingInOut = Nothing
                                If WaitForBadge IsNot Nothing Then WaitForBadge.Close()

                            End If

                        End If

                    Else
                        If WaitForBadge IsNot Nothing Then WaitForBadge.Close()
                    End If
                Case Globals.AppState.CheckIn
                    ' Check-in mode: a known tool is assigned to the employee doing the check-in.
                    TR = Globals.DBMgr.LookUpToolByTagID(TagStr)
                    If TR IsNot Nothing Then
                        TR.LastUser = Globals.CurrentUserCheckingInOut
                        '------------------------------------------------------
                        'check to see if this item has already been added to this 
                        'checkin/checkout session
                        '------------------------------------------------------
                        'Line item is already in the list
                        For Each LVI As ListViewItem In Me.lvCheckInOut.Items
                            ' Rows are matched by ToolId in the first column. A tool already in
                            ' this session is ignored and the reader resumes.
                            If LVI.Text = TR.ToolId Then
                                TagAlreadyExists = True
                                Exit For

                            End If
                        Next

                        If TagAlreadyExists Then
                            'Item is already in the list to be checked in/out - just ignore this tag read
                            SysMgr.EnableRFIDReader()
                            Exit Sub

                        End If
                        '------------------------------------------------------
                        'END  - Line item is already in the list
                        '------------------------------------------------------

                        'First check to see if the item is already checked in
                        Dim CheckedInToZone = ""

                        ' CheckedInToZone is passed to the call and then shown in the prompt.
                        If Globals.DBMgr.IsToolCheckedInToZone(TR.ToolId, CheckedInToZone) Then
                            'A tool is checked in that shouldn't be so 

                            Dim RetVal As String = InputBox("THIS TOOL IS SUPPOSED TO BE CHECKED IN ALREADY!  (Zone = " & CheckedInToZone & ")" & vbNewLine & "Please enter remarks below to explain why this happened.", "Policy Violation", "")
                            ' This path writes an "IN" activity record at once, with the entered
                            ' reason in the remarks. The normal path below only adds the row
                            ' selected, fills the details and enables them for editing.
                            TR.ToolStatus = ToolRecord.ToolStatusEnum.CheckedIn
                            TR.Remarks = "Policy Violation - Item checking in to zone while already in zone.  Reason:  " & RetVal
                            Globals.DBMgr.InsertActivityRecord(TR, "IN")
                            AddRecordToCheckInOutListView(TR, Color.White, False)
                            PopulateItemFields(TR)
                            SysMgr.EnableRFIDReader()

                        Else
                            AddRecordToCheckInOutListView(TR, Color.White, True)
                            PopulateItemFields(TR)
                            EnableDetails()
                            SysMgr.EnableRFIDReader()

                        End If

                    Else

                        'The tool does not exist in the db
                        Dim Person As EmployeeRecord = Globals.DBMgr.LookUpEmployeeByTagID(TagStr)
                        ' A tag that matches neither a tool nor an employee opens blank details
                        ' for a new tool, with the description focused. The reader stays off on
                        ' this path.
                        If Person Is Nothing Then
                            ClearDetailFields()
                            Me.lblTagID.Text = TagStr
                            EnableDetails()
                            Me.txtDescription.Focus()
                        Else
                            Me.tsslMessage.Text = "Employee Tag"
                            ShowNotification("Employee Tag", "This is an employee tag, expecting tool tag", ToolTipIcon.Warning)
                            SysMgr.EnableRFIDReader()
                        End If

                    End If

                Case Globals.AppState.CheckOut

                    ' Check-out mode: the selection is cleared before the scanned tool's row is
                    ' found or added.
                    Me.lvCheckInOut.SelectedItems.Clear()
                    TR = Globals.DBMgr.LookUpToolByTagID(TagStr)

                    'Make sure tool is in the correct zone
                    If TR IsNot Nothing AndAlso TR.CurrentZone <> Globals.CurrentZone Then
                        'For now, we just going to tell the user
                        MsgBox("This tool is supposed to be checked in to " & TR.CurrentZone & ".  An exception report is being created")
                    End If

                    '====================================================
                    'We found a valid tool - check it out.  If it was checked out to a different zone, log it
                    '====================================================
                    If TR IsNot Nothing Then
                        Dim OurZone As String = ""
                        Dim Quantity As Integer

                        TR.LastUser = Globals.CurrentUserCheckingInOut
                        If Globals.DBMgr.IsToolCheckedInToZone(TR.ToolId, OurZone) Then

                            TR.ToolStatus = ToolRecord.ToolStatusEnum.CheckedOut
                            'See if item is in the list already - if so, highlight and end
                            For Each LVI As ListViewItem In Me.lvCheckInOut.Items
                                ' The tool is already in the session list, so that row is updated
                                ' instead of adding a new one. Its quantity column then shows how
                                ' many items stay checked in.
                                If LVI.Text = TR.ToolId Then
                                    Dim LVT As ToolRecord = CType(LVI.Tag, ToolRecord)

                                    'Ask for the quanity being checked out
                                    If LVT.Quantity > 1 Then
                                        ' A cancelled or empty entry, text, or more than are checked
                                        ' in leaves the row as it was and the reader scanning: 5
                                        ' checked in with 2 out leaves 3.
                                        If Not Integer.TryParse(InputBox("There were " & LVT.Quantity.ToString & " items checked in for this record.  Enter how many are being checked out", "Quantity Checked Out"), Quantity) OrElse Quantity < 0 OrElse Quantity > LVT.Quantity Then
                                            SysMgr.EnableRFIDReader()
                                            Exit Sub
                                        End If
                                        ' The row's Tag is replaced by this record with the
                                        ' remaining count. If 5 were in and 2 go out, a later scan
                                        ' of the same tool asks about 3.
                                        TR.Quantity = LVT.Quantity - Quantity
                                    Else
                                        ' A record of quantity 1 or less is taken out in full, so
                                        ' 0 remain.
                                        TR.Quantity = 0
                                    End If

                                    LVI.Tag = TR
                                    LVI.SubItems(2).Text = TR.Quantity.ToString
                                    LVI.BackColor = Color.LightGreen
                                    PopulateItemFields(TR)
                                    DisableDetails()
                                    SysMgr.EnableRFIDReader()
                                    Exit Sub

                                End If

                            Next

                            ' A tool not yet in the list is added in green.
                            ' AddRecordToCheckInOutListView raises a quantity below 1 to 1.
                            PopulateItemFields(TR)
                            AddRecordToCheckInOutListView(TR, Color.LightGreen, False)
                            DisableDetails()
                            SysMgr.EnableRFIDReader()
                        Else
                            ' The tool is not checked in to any zone. The entered reason is logged
                            ' as an "OUT" activity with status UnKnown, and the reader stays off
                            ' on this path.
                            tmrLastID.Enabled = False
                            tmrLastID.Enabled = True
                            Dim RetVal As String = InputBox("THIS TOOL IS SUPPOSED TO BE CHECKED OUT ALREADY! (Zone = " & OurZone & ")" & vbNewLine & "Please enter remarks below to explain why this happened.", "Policy Violation", "")
                            TR.ToolStatus = ToolRecord.ToolStatusEnum.UnKnown
                            TR.Remarks = "Policy Violation - Item checking out of zone while already out of zone.  Reason:  " & RetVal
                            Globals.DBMgr.InsertActivityRecord(TR, "OUT")
                            Me.tsslMessage.Text = "This item is marked as being checked out"
                            ShowNotification("Checked Out", "This item is marked as being checked out", ToolTipIcon.Warning)

                        End If
                    Else
                        ' The tag belongs to no tool. The reader stays off on this path too.
                        tmrLastID.Enabled = False
                        tmrLastID.Enabled = True
                        Me.tsslMessage.Text = "Unknown Item - Tag Not Associated"
                        ShowNotification("Unknown Item", "Tag is not associated with an item or person", ToolTipIcon.Info)

                    End If


                Case Globals.AppState.InitializeTags
                    ' Tag initialisation mode: only tags that belong to no tool reach the blank
                    ' detail fields.
                    Dim TR2 As ToolRecord = Globals.DBMgr.LookUpToolByTagID(TagStr)
                    If TR2 IsNot Nothing Then
                        tmrLastID.Enabled = False
                        tmrLastID.Enabled = True
                        Me.tsslMessage.Text = "This " & TR2.Description & " already exists"
                        ShowNotification("Already Exists", TR2.Description & " Already Exists", ToolTipIcon.Warning)
                        ' An existing tool is not initialised again; the reader goes on to the next
                        ' tag.
                        SysMgr.EnableRFIDReader()
                        Exit Sub
                    End If

                    ' A new tag opens empty details with the tag ID shown and the reader left off.
                    ClearDetailFields()
                    Me.lblTagID.Text = TagStr
                    EnableDetails()
                    Me.txtDescription.Focus()

                Case Globals.AppState.DecommissionTags
                    ' Decommission mode: the cancel dialog is closed as soon as any tag is read.
                    Dim TR3 As ToolRecord = Globals.DBMgr.LookUpToolByTagID(TagStr)
                    SysMgr.DisableRFIDReader()
                    Me.CancelDecommission.Close()
                    Me.tsslMessage.Text = "Decommission Tag " & TagStr
                    ShowNotification("Delete", "Deccommission Tag " & TagStr, ToolTipIcon.Info)

                    If TR3 IsNot Nothing Then
                        ' Only Yes removes the association. No or Cancel skip the removal but
                        ' still reload the list and return to IDLE.
                        If MsgBox("Are you sure you want to remove the tag assocation for this " & TR3.Description & "?", MsgBoxStyle.YesNoCancel, "Delete Tag") = MsgBoxResult.Yes Then
                            If Globals.DBMgr.DecommissionTag(TagStr) Then
                                MsgBox("Tag assocation has been deleted.  You may re-use this tag for something else")
                            Else
                                MsgBox("There was a problem removing the tag assocation for this item")
                            End If
                        End If
                        'Now we reload the listview with the correct information

                        LoadWorkGroupRecords(Globals.CurrentWorkGroup)
                        Globals.CurrentState = Globals.AppState.IDLE
                    Else
                        ' The cancel dialog is closed and the reader off: a tag of no tool ends
                        ' decommission mode as well.
                        Globals.CurrentState = Globals.AppState.IDLE
                    End If

            End Select

            '======================================================================
            'Everytime we read tag, set the EAS bit 
            '======================================================================
            Try
                ' Every read that reaches this point gets its EAS bit set. The request is built by
                ' SLI.BuildSetEAS for the raw TagID, and the response is parsed only if the
                ' command runs. A parse failure is logged, and any exception here is ignored so it
                ' cannot stop the tag handling above.
                Dim Resp As ISO15693Response = Nothing
                If SysMgr.S002Ctrl.S002Comm.ISOCmdExec(S002ISO15693RequestType.ISO15693Request, SLI.BuildSetEAS(TagID), Resp) Then
                    If SLI.ParseSetEAS(Resp, EasError) = False Then
                        AppLogger.LogMsgUncond(LogLevel.ERR, "Error Setting EAS bit")

                    End If
                End If
            Catch ex As Exception


            End Try

        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.ERR, "Error in HandleTagRead:  {0}", Utilities.getFullErrorMessage(ex))
        Finally
            ' The local record is released in every case, including early exits.
            If TR IsNot Nothing Then

                TR = Nothing
            End If
        End Try
    End Sub

#End Region

#Region "ReaderState Updates"

    ''' <summary>
    ''' Shows the reader's task as text and colours in the status strip. Flashing is stopped before
    ''' the update for every task except AutoInventory, and started after it for AutoInventory. A
    ''' task without its own case is shown by its byte value, so a value of 9 shows "? 9 ?" on red.
    ''' </summary>
    Private Sub UpdateS002State(ByVal Status As S002Controller.ReaderTask)
        If Not Status = S002Controller.ReaderTask.AutoInventory Then
            FlashRFIDScanning(False)
        End If
        Select Case Status
            Case S002Controller.ReaderTask.AutoInventory
                '(( Scanning ))
                Me.tsslReaderStatus.Text = "(( Scanning ))"
                Me.tsslReaderStatus.ForeColor = Color.Black
                Me.tsslReaderStatus.BackColor = Color.LimeGreen

            Case S002Controller.ReaderTask.Errored
                Me.tsslReaderStatus.Text = "Error"
                Me.tsslReaderStatus.ForeColor = Color.White
                Me.tsslReaderStatus.BackColor = Color.Red

            Case S002Controller.ReaderTask.GetReaderStatus
                Me.tsslReaderStatus.Text = "Getting Status"
                Me.tsslReaderStatus.ForeColor = Color.Black
                Me.tsslReaderStatus.BackColor = Color.LimeGreen

            Case S002Controller.ReaderTask.Idle
                Me.tsslReaderStatus.Text = "On-Line"
                Me.tsslReaderStatus.ForeColor = Color.Black
                Me.tsslReaderStatus.BackColor = Color.LimeGreen

            Case S002Controller.ReaderTask.Initializing
                Me.tsslReaderStatus.Text = "Initializing"
                Me.tsslReaderStatus.ForeColor = Color.Black
                Me.tsslReaderStatus.BackColor = Color.Yellow

            Case S002Controller.ReaderTask.Stopped
                Me.tsslReaderStatus.Text = "Stopped"
                Me.tsslReaderStatus.ForeColor = Color.White
                Me.tsslReaderStatus.BackColor = Color.Red
            Case Else
                Me.tsslReaderStatus.Text = "? " & CByte(Status).ToString & " ?"
                Me.tsslReaderStatus.ForeColor = Color.White
                Me.tsslReaderStatus.BackColor = Color.Red
        End Select
        If Status = S002Controller.ReaderTask.AutoInventory Then
            FlashRFIDScanning(True)
        End If

    End Sub

#End Region

End Class
