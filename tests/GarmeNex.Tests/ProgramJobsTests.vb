Imports System.Drawing
Imports System.Windows.Forms
Imports GarmeNex
Imports Xunit
Imports H = GarmeNex.Tests.ProgramHarness
Imports Status = GarmeNex.ToolRecord.ToolStatusEnum

''' <summary>
''' The program's jobs 1-5 (start-up, badges, browsing, check-in, check-out) through frmMain as the
''' program runs it, on ProgramHarness.
''' </summary>
Public Class ProgramJobsTests
    Implements IClassFixture(Of ProgramDatabase)

    ''' <summary>
    ''' One ProgramDatabase is shared by every test in the class; seeded names carry P.Id, and the
    ''' LIKE P.Id &amp; "%" counts rely on that to see only this test's rows.
    ''' </summary>
    Private ReadOnly Db As ProgramDatabase

    Public Sub New(Db As ProgramDatabase)
        Me.Db = Db
    End Sub

    ''' <summary>
    ''' Counts UserActivity rows for the harness employee with one action code; Job2 shows "I" rows
    ''' from sign-ins and "O" rows from sign-outs.
    ''' </summary>
    Private Shared Function Logins(P As H, Code As String) As Integer
        Return H.Count("SELECT 1 FROM UserActivity WHERE UserID = @p0 AND ActionCode = @p1", P.Employee.EmployeeId, Code)
    End Function

    ''' <summary>
    ''' First-column texts in display order, so a whole list can be compared against an array with
    ''' Assert.Equal.
    ''' </summary>
    Private Shared Function Texts(List As ListView) As String()
        Return List.Items.Cast(Of ListViewItem).Select(Function(I) I.Text).ToArray
    End Function

    Private Shared Function Enabled(P As H, Name As String) As Boolean
        Return P.Member(Of Control)(Name).Enabled
    End Function

    ''' <summary>
    ''' True while the check-in/check-out panel shows, which is how tests tell that a session is
    ''' open or closed.
    ''' </summary>
    Private Shared Function Panel(P As H) As Boolean
        Return P.Member(Of Panel)("pnlCheckInOut").Visible
    End Function

    ''' <summary>
    ''' Logs in, shows the work group's tab and starts a check-in or check-out session with the
    ''' badge; returns the session's list.
    ''' </summary>
    Private Shared Function Begin(P As H, Button As String) As ListView
        P.Start()
        P.LogIn()
        P.ShowTab(P.WorkGroup)
        ' The badge reply is set before the click because the button asks for the badge while the
        ' click runs; a Cancel there leaves the panel closed, as CheckInAndOut_NeedAZoneAndABadge
        ' shows.
        P.Reply(Nothing, P.Badge)
        P.Click(Button)
        Assert.True(Panel(P))
        ' Waits until the reader status reads scanning, so a tag the caller presents next is read
        ' by this session.
        P.WaitFor(Function() P.Text("tsslReaderStatus") = "(( Scanning ))", "the reader to scan")
        Return P.Member(Of ListView)("lvCheckInOut")
    End Function

    <Fact>
    Public Sub Job1_StartUpShowsZoneWorkGroupTabsReaderAndClock()
        ' The name-value pairs after Db act as program settings (LastZone is read back through
        ' H.ProgramSettings in Job3); here CartID feeds the cart label.
        Using P As New H(Db, "CartID", "Cart-T1")
            ' One checked-in tool in the zone gives the "1 Items in the zone" count below.
            P.SeedTool("Wrench", Status.CheckedIn)
            P.Start()
            Dim Tabs As TabControl = P.Member(Of TabControl)("tcMain")
            Assert.Contains(P.WorkGroup, Tabs.TabPages.Cast(Of TabPage).Select(Function(T) T.Text))
            ' Start-up selects All Work Groups even though a tab for the harness work group
            ' exists.
            Assert.Equal("All Work Groups", Tabs.SelectedTab.Text)
            Assert.Equal(P.Zone, P.Text("lblZoneValue"))
            Assert.Equal("Cart-T1", P.Text("lblCartIdValue"))
            Assert.Equal("Connected", P.Text("tsslDBStatus"))
            Assert.Equal("1 Items in the zone", P.Text("tsslMessage"))
            ' The reader comes on line some time after start-up, so this waits instead of
            ' asserting at once.
            P.WaitFor(Function() P.Text("tsslReaderStatus") = "On-Line", "On-Line")
            ' Abbreviated month, two-digit day and four-digit year, e.g. "May 06, 2024".
            Assert.Equal(Now.ToString("MMM dd, yyyy"), P.Text("lblDate"))
            ' A 12-hour clock with seconds, e.g. "9:05:30 AM" or "12:00:00 PM".
            Assert.Matches("^1?[0-9]:[0-5][0-9]:[0-5][0-9] [AP]M$", P.Text("lblTime"))
            ' Check-in stays off until someone logs in.
            Assert.False(Enabled(P, "btnCheckInTools"))
        End Using
    End Sub

    <Fact>
    Public Sub StartUp_WithoutReaderOrSavedZone_AndStatusMessageExpires()
        ' False starts the program with no reader (P.Reader is Nothing below); the saved zone does
        ' not exist; messages expire after one second.
        Using P As New H(Db, False, "LastZone", "NoSuchZone", "MessageTimeOutSeconds", 1)
            P.Start()
            ' An unknown saved zone leaves both the label and Globals.CurrentZone empty, so no
            ' items are counted.
            Assert.Equal("", P.Text("lblZoneValue"))
            Assert.Equal("", Globals.CurrentZone)
            Assert.Null(P.Reader)
            Assert.Equal("0 Items in the zone", P.Text("tsslMessage"))
            P.WaitFor(Function() P.Text("tsslMessage") = "", "the message to expire")
        End Using
    End Sub

    <Fact>
    Public Sub Job2_StartUpBadgeLoginThenSignInAndSignOut()
        Using P As New H(Db)
            P.Start()
            P.LogIn()
            ' The start-up login records exactly one dialog, and it mentions Read-Only mode.
            Assert.Contains("Read-Only mode", P.Dialogs.Single)
            Assert.True(Enabled(P, "btnCheckInTools") AndAlso Enabled(P, "btnCheckOutTools"))
            Assert.Equal(P.Id & " Tester", Globals.CurrentUsers.Single.FullName)
            ' The start-up login writes one "I" row; the menu's Sign In adds more, and only "more
            ' than one" is checked.
            Assert.Equal(1, Logins(P, "I"))
            P.Reply(Nothing, P.Badge)
            P.Click("SignInToolStripMenuItem1")
            Assert.True(Logins(P, "I") > 1)
            P.Reply(Nothing, P.Badge)
            P.Click("SignOutToolStripMenuItem1")
            Assert.Equal(1, Logins(P, "O"))

            ' A badge number longer than nine characters, typed a key at a time.
            Dim LongBadge As String = "5" & P.Badge
            ' As in every insert in this class, the record's first argument is the MD5 hash of the
            ' badge number.
            DBMgr.InsertEmployee(New EmployeeRecord(GenerateMD5Hash(LongBadge), "Long", P.Id, LongBadge))
            ' Appending one character at a time makes each partial badge a separate text change
            ' before OK is clicked.
            P.Answer(Sub(F)
                         Dim Box As TextBox = H.Find(Of TextBox)(F).First
                         For Each Key As Char In LongBadge
                             Box.Text &= Key
                         Next
                         H.Find(Of Button)(F).First(Function(B) B.Text = "OK").PerformClick()
                     End Sub)
            P.Click("SignInToolStripMenuItem1")
            ' The new worker is added after the one already signed in, so Last is the newest.
            Assert.Equal(P.Id & " Long", Globals.CurrentUsers.Last.FullName)
        End Using
    End Sub

    <Fact>
    Public Sub BadgeDialog_UnknownBadgeAnsweredNoStaysOpen_EmptyOkIsReadOnly()
        Using P As New H(Db)
            P.Start()
            P.Answer(Sub(F)
                         ' Both tries happen within one showing of the dialog: an unknown badge
                         ' first, then an empty entry.
                         H.Find(Of TextBox)(F).First.Text = "000000001"
                         H.Find(Of Button)(F).First(Function(B) B.Text = "OK").PerformClick()
                         ' After the not-found question is answered No, the badge dialog is still
                         ' open for another entry.
                         Assert.True(F.Visible)
                         H.Find(Of TextBox)(F).First.Text = ""
                         H.Find(Of Button)(F).First(Function(B) B.Text = "OK").PerformClick()
                     End Sub)
            ' The No answers the not-found question raised by the first OK.
            P.Reply("No")
            P.StartUpLogIn()
            ' Dialogs(1) is the second recorded dialog, the not-found message.
            Assert.Contains("Could not find user with User ID 000000001", P.Dialogs(1))
            Assert.True(Globals.IsReadOnly)
            Assert.False(Enabled(P, "btnCheckInTools"))
            Assert.Equal(0, Logins(P, "I"))
        End Using

        ' A badge with no name on it opens read-only as well, and signs nobody in.
        Using P As New H(Db)
            ' An employee whose two name fields are both empty.
            Dim Nameless As New EmployeeRecord(GenerateMD5Hash("N" & P.Id), "", "", "N" & P.Id)
            DBMgr.InsertEmployee(Nameless)
            P.Start()
            P.Reply("OK", "N" & P.Id)
            P.StartUpLogIn()
            Assert.True(Globals.IsReadOnly)
            Assert.False(Enabled(P, "btnCheckInTools"))
            ' Nor through the Sign In menu.
            P.Reply("OK", "N" & P.Id)
            P.Click("SignInToolStripMenuItem1")
            ' The employee row is removed before the assertions; they read only Globals and
            ' UserActivity.
            H.Query("DELETE FROM Employees WHERE EmployeeId = @p0", Nameless.EmployeeId)
            ' Nothing and an empty list both mean nobody is signed in.
            Assert.True(Globals.CurrentUsers Is Nothing OrElse Globals.CurrentUsers.Count = 0)
            Assert.Equal(0, H.Count("SELECT 1 FROM UserActivity WHERE UserID = @p0", Nameless.EmployeeId))
        End Using
    End Sub

    <Fact>
    Public Sub RfidBadge_ToolTagRefusedThenBadgeTagLogsIn()
        ' With EmployeeIDType set to RFID, the badge is read from a presented tag rather than
        ' typed.
        Using P As New H(Db, "EmployeeIDType", "RFID")
            P.SeedTool("Drill", Status.CheckedIn, P.Uid(1))
            Dim Worker As New EmployeeRecord(GenerateMD5Hash(P.Uid(2)), "Rfid", P.Id, P.Uid(2))
            DBMgr.InsertEmployee(Worker)
            P.Start()
            ' Inside the badge dialog the tool's tag is refused with a status message and the
            ' dialog stays up; the worker's tag then completes the login.
            P.Answer(Sub(F)
                         P.Present(P.Uid(1))
                         Assert.Equal("This tag is for a tool, not a user", P.Text("tsslMessage"))
                         P.Present(P.Uid(2))
                     End Sub)
            P.StartUpLogIn()
            Assert.True(Enabled(P, "btnCheckInTools"))
            Assert.Equal(Worker.EmployeeId, Globals.CurrentUsers.Single.EmployeeId)
        End Using
    End Sub

    <Fact>
    Public Sub Job3_SelectZoneBrowseWorkGroupTabsAndPreviewPhoto()
        Using P As New H(Db)
            Dim Zone2 As String = P.Id & "Z2"
            DBMgr.InsertZone(Zone2)
            ' Level is in the second zone and Saw in the harness zone, so after switching zones
            ' only Level is listed.
            P.SeedTool("Level", Status.CheckedIn, InZone:=Zone2)
            P.SeedTool("Saw", Status.CheckedIn)
            DBMgr.InsertPhotoForTool(P.Id & "Level", "photos\" & P.Id & ".png")
            P.Start()
            P.Answer(Sub(F)
                         H.Find(Of ListBox)(F).First.SelectedItem = Zone2
                         H.Find(Of Button)(F).First(Function(B) B.Text = "OK").PerformClick()
                     End Sub)
            ' Clicking the zone label opens the zone list that the handler above answers.
            P.Invoke("lblZoneValue_Click", Nothing, EventArgs.Empty)
            Assert.Equal(Zone2, P.Text("lblZoneValue"))
            ' The choice is saved as LastZone for the next start-up.
            Assert.Equal(Zone2, H.ProgramSettings()("LastZone"))
            ' All Work Groups: the zone's items, grouped by work group.
            Dim List As ListView = P.Member(Of ListView)("lvTemplate")
            Assert.Equal({P.Id & "Level"}, Texts(List))
            Assert.Equal(P.WorkGroup, List.Items(0).Group.Header)

            Dim Tabs As TabControl = P.Member(Of TabControl)("tcMain")
            P.ShowTab(P.WorkGroup)
            ' The selected work-group tab holds the very lvTemplate list used by All Work Groups,
            ' not a copy.
            Assert.Same(List, Tabs.SelectedTab.Controls(0))
            ' Columns in order: tool ID, description, quantity 1, two "No" columns, today's short
            ' date, the worker's name, and empty remarks (column 7).
            Assert.Equal({P.Id & "Level", "Level", "1", "No", "No", Now.ToShortDateString, P.Id & " Tester", ""}, List.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(S) S.Text))
            Assert.Equal(3, List.Items(0).ImageIndex)
            P.Click("btnViewAllWorkGroups")
            Assert.Equal("All Work Groups", Tabs.SelectedTab.Text)
            ' A work group typed in lower case still selects the tab with its own casing.
            P.Reply("OK", P.WorkGroup.ToLower)
            P.Click("btnViewSpecificWorkGroup")
            Assert.Equal(P.WorkGroup, Tabs.SelectedTab.Text)

            ' The photo of the row under the mouse, closed again by its timer.
            P.Member(Of Timer)("tmrClosePhoto").Interval = 100
            ' The real cursor is put 5 pixels inside the first row, since the click handler picks
            ' the row under the mouse.
            Cursor.Position = List.PointToScreen(List.Items(0).Bounds.Location + New Size(5, 5))
            P.Invoke("lvTemplate_Click", List, EventArgs.Empty)
            Dim Photo As frmShowPhotoLarge = Application.OpenForms.OfType(Of frmShowPhotoLarge).Single
            P.WaitFor(Function() Photo.IsDisposed, "the photo to close")
            ' A click on the tab page around the list shows no photo.
            P.Invoke("tpTemplate_Click", Tabs.SelectedTab, EventArgs.Empty)
            Assert.Empty(Application.OpenForms.OfType(Of frmShowPhotoLarge))
        End Using
    End Sub

    <Fact>
    Public Sub Job4_CheckInTagReadsNewItemAndSaveAndClose()
        Using P As New H(Db)
            ' Wrench starts checked out, so checking it in is no policy violation.
            P.SeedTool("Wrench", Status.CheckedOut, P.Uid(1))
            Dim List As ListView = Begin(P, "btnCheckInTools")
            Assert.Equal(Globals.AppState.CheckIn, Globals.CurrentState)
            Assert.Equal(P.Id & " Tester", P.Text("lblWorkerName"))
            ' A known tool's tag: its row and details; Save Item keeps the edits in the row.
            P.Present(P.Uid(1))
            Assert.Equal(1, List.Items.Count)
            Assert.True(Enabled(P, "gbDetails"))
            P.Text("txtRemarks") = "oiled"
            P.Text("txtDescription") = "Wrench 10mm"
            P.Click("btnSaveItem")
            ' Remarks sit in column 7 and the description in column 1 of the session row.
            Assert.Equal("oiled", List.Items(0).SubItems(7).Text)
            Assert.Equal("Wrench 10mm", List.Items(0).SubItems(1).Text)
            ' An unknown tag: a new item, typed in and saved at once.
            P.Present(P.Uid(2))
            P.Text("txtToolID") = P.Id & "Hammer"
            P.Text("txtDescription") = "Hammer"
            P.Text("txtQuantityCheckedIn") = "2"
            P.Click("btnSaveItem")
            Assert.Equal({P.Id & "Wrench", P.Id & "Hammer"}, Texts(List))
            Assert.Equal(1, H.Count("SELECT 1 FROM Tools WHERE ToolID = @p0 AND TagID = @p1 AND Quantity = 2", P.Id & "Hammer", P.Uid(2)))

            ' Save All marks both tools checked in to the current zone and work group, logs an 'I'
            ' ActivityLog row for each with the edits, and closes the panel.
            P.Click("btnSaveAll")
            Assert.False(Panel(P))
            Assert.Equal(2, H.Count("SELECT 1 FROM Tools WHERE ToolID LIKE @p0 AND Status = 'CheckedIn' AND CurrentZone = @p1 AND CurrentWorkGroup = @p2", P.Id & "%", P.Zone, P.WorkGroup))
            Assert.Equal(2, H.Count("SELECT 1 FROM ActivityLog WHERE ToolID LIKE @p0 AND ActionCode = 'I' AND Zone = @p1", P.Id & "%", P.Zone))
            Assert.Equal("oiled", H.Query("SELECT Remarks FROM ActivityLog WHERE ToolID = @p0", P.Id & "Wrench").Rows(0)(0))
            Assert.Equal("Wrench 10mm", H.Query("SELECT Description FROM Tools WHERE ToolID = @p0", P.Id & "Wrench").Rows(0)(0))
            ' The session adds a second "I" activity to the start-up login's.
            Assert.Equal(2, Logins(P, "I"))
            Assert.Equal(2, P.Member(Of ListView)("lvTemplate").Items.Count)
            Assert.True(Enabled(P, "btnCheckInTools"))
        End Using
    End Sub

    <Fact>
    Public Sub CheckInAndOut_NeedAZoneAndABadge()
        ' An empty LastZone starts the program with no zone.
        Using P As New H(Db, "LastZone", "")
            P.Start()
            P.LogIn()
            ' Without a zone, both buttons stop with a message before asking for a badge.
            P.Click("btnCheckInTools")
            Assert.Equal("Please Select a Zone to Continue", P.Text("tsslMessage"))
            P.Click("btnCheckOutTools")
            Assert.Equal("Please Select a Zone to Continue", P.Text("tsslMessage"))
            Globals.CurrentZone = P.Zone
            P.Reply("Cancel")
            P.Click("btnCheckInTools")
            Assert.Equal("Can't find employee credentials", P.Text("tsslMessage"))
            P.Reply("Cancel")
            P.Click("btnCheckOutTools")
            ' The two buttons' messages differ only in a capital E, and Assert.Equal compares them
            ' exactly.
            Assert.Equal("Can't find Employee credentials", P.Text("tsslMessage"))
            Assert.False(Panel(P))
        End Using
    End Sub

    <Fact>
    Public Sub CheckIn_ItemDetailsChecksRemarksDeleteAndCancel()
        Using P As New H(Db)
            DBMgr.InsertRemark(P.Id & " frayed")
            Dim List As ListView = Begin(P, "btnCheckInTools")
            ' Add New Item opens the details with no tag.
            P.Click("btnAddNewItem")
            Assert.True(Enabled(P, "gbDetails"))
            ' Each OK dismisses a refusal: first for the empty quantity, then for the empty
            ' description.
            P.Reply("OK")
            P.Click("btnSaveItem")
            Assert.StartsWith("Enter Quantity:", P.Dialogs.Last)
            P.Text("txtQuantityCheckedIn") = "1"
            P.Reply("OK")
            P.Click("btnSaveItem")
            Assert.StartsWith("Enter Description:", P.Dialogs.Last)
            ' A standard remark, then the untagged item saved under a MAN id at once.
            P.Text("txtDescription") = "Rope"
            P.Click("btnSelectRemark")
            Dim Remarks As ListBox = P.Member(Of ListBox)("lstRemarks")
            Assert.True(Remarks.Visible)
            Remarks.SelectedItem = P.Id & " frayed"
            Assert.Equal(P.Id & " frayed", P.Text("txtRemarks"))
            Assert.False(Remarks.Visible)
            ' Picking the same remark a second time hides the list again too.
            P.Click("btnSelectRemark")
            Assert.True(Remarks.Visible)
            Remarks.SelectedItem = P.Id & " frayed"
            Assert.False(Remarks.Visible)
            ' Yes answers the "Not RFID Enabled" question, and the item is saved at once.
            P.Reply("Yes")
            P.Click("btnSaveItem")
            Assert.StartsWith("Not RFID Enabled:", P.Dialogs.Last)
            Dim Man As String = List.Items.Cast(Of ListViewItem).Single.Text
            ' "MAN" plus 16 digits; the same value becomes the tool's TagID.
            Assert.Matches("^MAN[0-9]{16}$", Man)
            Assert.Equal(P.Id & " frayed", List.Items(0).SubItems(7).Text)
            Assert.Equal(1, H.Count("SELECT 1 FROM Tools WHERE ToolID = @p0 AND TagID = @p0", Man))
            ' Deleting the row leaves the tool in the database.
            List.Items(0).Selected = True
            P.Reply("Yes")
            P.Click("DeleteItemFromCheckInOut")
            Assert.Equal(0, List.Items.Count)
            Assert.Equal(1, H.Count("SELECT 1 FROM Tools WHERE ToolID = @p0", Man))
            ' Cancel details forgets the last tag, so the same tag reads again.
            P.Present(P.Uid(1))
            P.Click("btnCancelDetails")
            Assert.Equal("", P.Text("lblTagID"))
            Assert.False(Enabled(P, "gbDetails"))
            P.Present(P.Uid(1))

            ' Cancel closes the panel without saving and clears Globals.CurrentUserCheckingInOut.
            P.Click("btnCancelCheckInOut")
            Assert.False(Panel(P))
            Assert.True(Enabled(P, "btnCheckInTools"))
            Assert.Null(Globals.CurrentUserCheckingInOut)
        End Using
    End Sub

    <Fact>
    Public Sub CheckIn_ToolAlreadyInIsAPolicyViolation_BadgeTagRefused_LostReaderComesBack()
        Using P As New H(Db)
            P.SeedTool("Drill", Status.CheckedIn, P.Uid(1))
            DBMgr.InsertEmployee(New EmployeeRecord(GenerateMD5Hash(P.Uid(2)), "Rfid", P.Id, P.Uid(2)))
            Dim List As ListView = Begin(P, "btnCheckInTools")
            ' The typed reason is stored after the fixed policy text in the ActivityLog remarks.
            P.Reply("OK", "forgot")
            P.Present(P.Uid(1))
            ' The violating tool still gets its row.
            Assert.Equal(1, List.Items.Count)
            Assert.StartsWith("Policy Violation: THIS TOOL IS SUPPOSED TO BE CHECKED IN ALREADY!  (Zone = " & P.Zone & ")", P.Dialogs.Last)
            Assert.Equal("Policy Violation - Item checking in to zone while already in zone.  Reason:  forgot",
                         H.Query("SELECT Remarks FROM ActivityLog WHERE ToolID = @p0 AND ActionCode = 'I'", P.Id & "Drill").Rows(0)(0))
            ' The reader goes on to the next tag.
            P.Present(P.Uid(2))
            ' A badge tag during check-in only shows "Employee Tag" and adds no row.
            Assert.Equal("Employee Tag", P.Text("tsslMessage"))
            Assert.Equal(1, List.Items.Count)

            ' The link to the reader is lost and comes back: the session reads tags again.
            Dim Port As Integer = P.Sim.Port
            P.Sim.Dispose()
            ' The new simulator starts with no tags; the added tag reaches lblTagID only once the
            ' program has reconnected.
            Using Back As New ReaderSimProcess("s002", "", Port)
                Back.Send("ADD " & P.Uid(3))
                P.WaitFor(Function() P.Text("lblTagID") = P.Uid(3), "a read after the reader came back")
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Job5_CheckOutByTagAndManuallyThenSaveAndClose()
        Using P As New H(Db)
            P.SeedTool("Wrench", Status.CheckedIn, P.Uid(1))
            ' Saw sits in another zone and must never be listed.
            P.SeedTool("Saw", Status.CheckedIn, InZone:=P.Id & "Z2")
            ' Rags has a MAN tag id and a quantity of 3, so it is checked out by hand.
            DBMgr.InsertTool(New ToolRecord(P.Id & "Rags", "Rags") With {.TagID = "MAN" & P.Id, .ToolStatus = Status.CheckedIn,
                .Quantity = 3, .CurrentZone = P.Zone, .CurrentWorkGroup = P.WorkGroup})
            Dim List As ListView = Begin(P, "btnCheckOutTools")
            Assert.Equal(Globals.AppState.CheckOut, Globals.CurrentState)
            ' The worker's own items first, in yellow; untagged ones in blue.
            Assert.Equal({P.Id & "Wrench", P.Id & "Rags"}, Texts(List))
            Assert.Equal({Color.Yellow, Color.LightSteelBlue}, List.Items.Cast(Of ListViewItem).Select(Function(I) I.BackColor))
            P.Present(P.Uid(1))
            ' A read turns the row green and lowers its quantity column: Wrench goes from 1 to
            ' "0".
            Assert.Equal(Color.LightGreen, List.Items(0).BackColor)
            Assert.Equal("0", List.Items(0).SubItems(2).Text)
            List.Items(1).Selected = True
            ' Manual check-out of the selected Rags row with 2 taken: 3 - 2 leaves "1".
            P.Reply("OK", "2")
            P.Click("btnManualCheckOut")
            Assert.Equal(Color.LightGreen, List.Items(1).BackColor)
            Assert.Equal("1", List.Items(1).SubItems(2).Text)

            P.Click("btnSaveAll")
            Assert.False(Panel(P))
            ' Checked-out tools keep no zone: CurrentZone becomes empty for Wrench and Rags.
            Assert.Equal(2, H.Count("SELECT 1 FROM Tools WHERE ToolID LIKE @p0 AND Status = 'CheckedOut' AND CurrentZone = ''", P.Id & "%"))
            Assert.Equal(2, H.Count("SELECT 1 FROM ActivityLog WHERE ToolID LIKE @p0 AND ActionCode = 'O' AND Zone = @p1", P.Id & "%", P.Zone))
            Assert.Equal(1, Logins(P, "O"))
            ' Only Saw, in the other zone, is left, so the harness zone's list is empty.
            Assert.Equal(0, P.Member(Of ListView)("lvTemplate").Items.Count)

            ' From All Work Groups: the zone's tools only.
            P.ShowTab("All Work Groups")
            P.Reply(Nothing, P.Badge)
            P.Click("btnCheckOutTools")
            ' From All Work Groups the session lists only the current zone's tools.
            Assert.DoesNotContain(P.Id & "Saw", Texts(List))
        End Using
    End Sub

    <Fact>
    Public Sub CheckOut_UnknownOutAndOtherZoneTags_ManualCheckOutChecks()
        Using P As New H(Db)
            Dim Zone2 As String = P.Id & "Z2"
            ' Rags is untagged with quantity 3; Nails and Screws each hold 5.
            P.SeedTool("Rags", Status.CheckedIn, "", 3)
            P.SeedTool("Gone", Status.CheckedOut, P.Uid(1))
            P.SeedTool("Level", Status.CheckedIn, P.Uid(2), InZone:=Zone2)
            P.SeedTool("Nails", Status.CheckedIn, P.Uid(4), 5)
            P.SeedTool("Screws", Status.CheckedIn, P.Uid(5), 5)
            Dim List As ListView = Begin(P, "btnCheckOutTools")
            ' Finds the single row whose text is the test's tool name.
            Dim Row As Func(Of String, ListViewItem) = Function(Name) List.Items.Cast(Of ListViewItem).Single(Function(I) I.Text = P.Id & Name)
            ' A quantity that is no number, or more than are checked in, checks nothing out and the
            ' reader reads on.
            P.Reply("OK", "abc")
            P.Present(P.Uid(4))
            P.Reply("OK", "9")
            P.Present(P.Uid(5))
            Assert.Equal({"5", "5"}, {Row("Nails").SubItems(2).Text, Row("Screws").SubItems(2).Text})
            P.Present(P.Uid(3))
            Assert.Equal("Unknown Item - Tag Not Associated", P.Text("tsslMessage"))
            ' The test restarts the reader after this refusal and after the next one before
            ' presenting another tag.
            P.Click("btnRestartReader")
            P.Reply("OK", "lost")
            P.Present(P.Uid(1))
            Assert.Equal("This item is marked as being checked out", P.Text("tsslMessage"))
            ' A tool already out still gets an 'O' ActivityLog row carrying the typed reason.
            Assert.Equal("Policy Violation - Item checking out of zone while already out of zone.  Reason:  lost",
                         H.Query("SELECT Remarks FROM ActivityLog WHERE ToolID = @p0 AND ActionCode = 'O'", P.Id & "Gone").Rows(0)(0))
            P.Click("btnRestartReader")
            P.Reply("OK")
            P.Present(P.Uid(2))
            ' A tool from another zone is warned about with that zone's name but is still checked
            ' out (green).
            Assert.Contains("supposed to be checked in to " & Zone2, P.Dialogs.Last)
            Assert.Equal(Color.LightGreen, Row("Level").BackColor)
            ' Manual Check Out with nothing selected, then with a quantity that is no number.
            Row("Rags").Selected = True
            ' Selecting then clearing leaves no row selected.
            List.SelectedItems.Clear()
            P.Click("btnManualCheckOut")
            ' This warning comes as a NotifyIcon balloon, not as a dialog.
            Assert.Equal("A record must be selected to proceed", P.Member(Of NotifyIcon)("NotifyInfo").BalloonTipText)
            Row("Rags").Selected = True
            ' "abc" answers the quantity prompt and OK dismisses the error; Rags stays at 3.
            P.Reply("OK", "abc")
            P.Reply("OK")
            P.Click("btnManualCheckOut")
            Assert.Contains("Error during manual checkout", P.Dialogs.Last)
            Assert.Equal("3", Row("Rags").SubItems(2).Text)
            ' The reader is on again.
            P.Present(P.Uid(6))
            Assert.Equal("Unknown Item - Tag Not Associated", P.Text("tsslMessage"))
            P.Reply("OK")
            P.Click("DeleteItemFromCheckInOut")
            Assert.Contains("Items can only be deleted when in Check-In mode", P.Dialogs.Last)
            ' Deleting is refused in check-out mode, so all four rows remain.
            Assert.Equal(4, List.Items.Count)
        End Using
    End Sub

    <Fact>
    Public Sub CheckIn_WorkPackagePromptAddsItsWorkGroupTab()
        ' UseWorkPackage makes check-in ask for a work package.
        Using P As New H(Db, "UseWorkPackage", True)
            P.Start()
            P.LogIn()
            P.Reply("OK", P.Id & "WP")
            P.Reply(Nothing, P.Badge)
            P.Click("btnCheckInTools")
            ' Dialogs(1) follows the start-up login's dialog; the new work package becomes a
            ' WorkGroups row and the selected tab.
            Assert.StartsWith("Enter Work Package:", P.Dialogs(1))
            Assert.Equal(1, H.Count("SELECT 1 FROM WorkGroups WHERE WorkGroup = @p0", P.Id & "WP"))
            Assert.Equal(P.Id & "WP", P.Member(Of TabControl)("tcMain").SelectedTab.Text)
            Assert.True(Panel(P))
        End Using
    End Sub

End Class
