Imports System.Data.Common
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports GarmeNex
Imports RenleTro.RFID.DalmeLix.S002
Imports RenleTro.RFID.ISO15693
Imports Xunit
Imports Status = GarmeNex.ToolRecord.ToolStatusEnum
Imports H = GarmeNex.Tests.ProgramHarness

''' <summary>
''' The program's jobs 6 and 8-12 (photos and camera, tag maintenance, reports, administration,
''' backup and handheld, help and exit) through frmMain's menus and handlers on ProgramHarness,
''' and through GarmeNex.exe run by RunProgram where the program ends its process or needs its
''' own folder.
''' </summary>
Public Class ProgramAdminTests
    Implements IClassFixture(Of ProgramDatabase)

    ''' <summary>
    ''' These flags are used to read the private msgbox_text field of message box forms, whatever
    ''' its visibility.
    ''' </summary>
    Private Const ALL As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
    Private ReadOnly Db As ProgramDatabase

    Public Sub New(Db As ProgramDatabase)
        Me.Db = Db
        ' Connect runs once per test, since xUnit builds the class anew for each test while the
        ' database fixture is shared.
        Db.Connect()
    End Sub

    Private Shared Function NewFolder(P As H, Name As String) As String
        ' The folder name starts with the harness's Id, so concurrent harnesses never share a
        ' folder; callers delete it in Finally.
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath, P.Id & Name)).FullName
    End Function

    Private Shared Function Rows(Sql As String, ParamArray Args() As Object) As DataRowCollection
        ' Parameters bind as @p0, @p1 in order. INSERT statements go through here too and simply
        ' return no rows.
        Return H.Query(Sql, Args).Rows
    End Function

    Private Shared Function Find(Of T As Control)(F As Form, Name As String) As T
        ' Indexing (0) throws when no control has the name, so a renamed control fails at once.
        Return CType(F.Controls.Find(Name, True)(0), T)
    End Function

    ' Runs a handler of frmMain that the test can't click (sender and e are not used).
    Private Shared Sub Run(P As H, Handler As String)
        ' The handlers ignore sender and e, so Nothing for both is enough. DoEvents then processes
        ' the messages the handler posted, such as a form shown or closed, before the test looks.
        P.Invoke(Handler, Nothing, Nothing)
        Application.DoEvents()
    End Sub

    ' Clicks a Reports menu item; returns the HTML its report window was given, then its title.
    Private Shared Function Report(P As H, Item As String) As String
        Dim Html As String = Nothing
        ' Every window is closed, whether it is a report or not. Only frmWebBrowser's HTML is
        ' kept, with its title appended as "<title:…>" so tests can check the title with EndsWith.
        P.Answer(Sub(F)
                     If TypeOf F Is frmWebBrowser Then Html = CType(F, frmWebBrowser).ReportHtml & "<title:" & F.Text & ">"
                     F.Close()
                 End Sub)
        P.Click(Item)
        ' The failure message lists the dialogs the harness saw, which shows why no report came.
        Assert.True(Html IsNot Nothing, "No report; dialogs: " & String.Join(" | ", P.Dialogs))
        Return Html
    End Function

    ''' <summary>
    ''' Answers the message boxes that show while a dialog the harness answers is still open (it
    ''' waits for that one to close): notes each in Said and clicks the next of Buttons.
    ''' </summary>
    Private Shared Function Boxes(Said As List(Of String), ParamArray Buttons() As String) As Timer
        ' Last holds the box handled on an earlier tick, so a box still on screen is not clicked a
        ' second time.
        Dim Last As Form = Nothing
        ' The timer starts at once; the caller disposes it when the dialog is done.
        Dim T As New Timer With {.Interval = 50, .Enabled = True}
        AddHandler T.Tick,
            Sub()
                Dim Box As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(F) F.Visible AndAlso F.GetType.Name = "MessageBoxForm")
                ' Handling stops after one box per entry in Buttons; Said.Count is the number of
                ' boxes handled so far.
                If Box Is Nothing OrElse Box Is Last OrElse Said.Count = Buttons.Length Then Return
                Last = Box
                ' The entry takes the form "title: text", the same form the harness uses for its
                ' dialogs.
                Said.Add(Box.Text & ": " & CStr(Box.GetType.GetField("msgbox_text", ALL).GetValue(Box)))
                ' Said.Count − 1 indexes the button for this box, so with ("Yes", "OK") the first
                ' box gets Yes and the second gets OK. Mnemonic ampersands are stripped, so "&Yes"
                ' matches "Yes".
                H.Find(Of Button)(Box).First(Function(B) B.Text.Replace("&", "") = Buttons(Said.Count - 1)).PerformClick()
            End Sub
        Return T
    End Function

    ' Whether the tag answers the NXP ICODE SLI EAS alarm, that is whether its EAS bit is set.
    Private Shared Function EASSet(P As H, TagUid As String) As Boolean
        ' AddressMode sends the command only to the tag whose UID follows in the data.
        Dim Cmd As New ISO15693Command(RequestFlags.HighDataRate Or RequestFlags.AddressMode, CType(&HA5, RenleTro.RFID.ISO15693.CommandId))
        Dim Data As New List(Of Byte) From {4}
        ' The hex UID is parsed to a 64-bit value. BitConverter writes it in the machine's byte
        ' order, which is little-endian on the usual platforms, so the least significant byte goes
        ' first.
        Data.AddRange(BitConverter.GetBytes(Convert.ToUInt64(TagUid, 16)))
        Cmd.SetData(Data.ToArray)
        Dim Resp As ISO15693Response = Nothing
        ' AndAlso keeps Resp from being read when the call itself fails. An error response and a
        ' failed call both count as the bit being clear.
        Return P.Reader.S002Comm.ISOCmdExec(S002ISO15693RequestType.ISO15693Request, Cmd, Resp) AndAlso Not Resp.IsError
    End Function

    ' Tag Initialization, a new tag read and its details typed in.
    Private Shared Sub ReadNewTag(P As H, TagUid As String, Name As String)
        P.Click("TagInitializationToolStripMenuItem")
        P.Bring(TagUid)
        ' The details may only be typed once lblTagID shows the read tag.
        P.WaitFor(Function() P.Text("lblTagID") = TagUid, "the tag read")
        P.Member(Of TextBox)("txtDescription").Text = Name
        ' ToolID is the harness Id followed by the name, so "Drill" gives P.Id & "Drill", the ID
        ' the later queries and photo names use.
        P.Member(Of TextBox)("txtToolID").Text = P.Id & Name
        P.Member(Of TextBox)("txtQuantityCheckedIn").Text = "2"
    End Sub

    ' ---- 6. Photos and camera ----

    <Fact>
    Public Sub Job6_TakeBrowseEnlargeAndDeletePhotos()
        Using P As New H(Db, "UseCamera", True)
            Dim Photos As String = NewFolder(P, "Photos")
            Try
                ' Photos go to a fresh folder, set before the program starts.
                H.ProgramSettings()("PhotoStorageLocation") = Photos
                P.Start()
                ReadNewTag(P, P.Uid(1), "Drill")
                ' The item is saved before any photo, because Take Picture on an empty list only
                ' shows a message, as Job 8 checks.
                P.Click("btnSaveItem")
                Dim Pic As PictureBox = P.Member(Of PictureBox)("picTool")
                P.WaitFor(Function() Pic.Image IsNot Nothing, "a camera frame")
                P.Click("btnTakePicture")
                ' The first photo is named ToolID & "_1.jpg".
                Assert.True(File.Exists(Path.Combine(Photos, P.Id & "Drill_1.jpg")))
                Dim List As ListView = P.Member(Of ListView)("lvCheckInOut")
                ' The label uses the singular for one photo. The selected row's ImageIndex becomes
                ' 3 once the row has a photo.
                Assert.Equal({"1 Photo", "3"}, {P.Text("lblPictureTotal"), CStr(List.SelectedItems(0).ImageIndex)})
                P.Click("btnTakePicture")

                ' The row selected again shows its first photo; < and > stop at the ends.
                List.SelectedItems.Clear()
                ' Selecting the row again makes it load its photos from the start.
                List.Items(0).Selected = True
                Assert.Equal("2 Photos", P.Text("lblPictureTotal"))
                Assert.EndsWith("Drill_1.jpg", Pic.ImageLocation)
                ' Two Next clicks with only two photos must stay on the last one; two Previous
                ' clicks must likewise stay on the first.
                P.Click("btnNextPhoto")
                P.Click("btnNextPhoto")
                Assert.EndsWith("Drill_2.jpg", Pic.ImageLocation)
                P.Click("btnPreviousPhoto")
                P.Click("btnPreviousPhoto")
                Assert.EndsWith("Drill_1.jpg", Pic.ImageLocation)

                ' Clicking the picture opens the large view, and leaving it with the mouse closes
                ' that view again.
                Run(P, "picTool_Click")
                Assert.Single(Application.OpenForms.OfType(Of frmShowPhotoLarge))
                Run(P, "picTool_MouseLeave")
                Assert.Empty(Application.OpenForms.OfType(Of frmShowPhotoLarge))

                ' After the Previous clicks the shown photo is Drill_1, so deleting it leaves only
                ' Drill_2 in PhotoInfo.
                Run(P, "llDeletePicture_LinkClicked")
                Assert.Equal(P.Id & "Drill_2.jpg", Rows("SELECT FileName FROM PhotoInfo WHERE ToolID = @p0", P.Id & "Drill").Cast(Of DataRow).Single()(0))
            Finally
                Directory.Delete(Photos, True)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Job6_StopAndStartCamera()
        Using P As New H(Db, False, "UseCamera", True)
            P.Start()
            Dim Pic As PictureBox = P.Member(Of PictureBox)("picTool")
            ' After stopping, the picture must keep the very same Image object through 600 ms of
            ' message pumping. Starting the video must then replace it, which is checked by
            ' reference.
            Run(P, "llStopVideo_LinkClicked")
            Dim Frame As Drawing.Image = Pic.Image
            P.Pump(600)
            Assert.Same(Frame, Pic.Image)
            Run(P, "llStartVideo_LinkClicked")
            P.WaitFor(Function() Pic.Image IsNot Frame, "a new frame")
        End Using
    End Sub

    ' ---- 8. Tag maintenance ----

    <Fact>
    Public Sub Job8_TagInitializationSavesANewToolAndSetsItsEASBit()
        Using P As New H(Db)
            P.Start()
            ' The tag starts without the bit, so a bit found later was set by Tag Initialization.
            Assert.False(EASSet(P, P.Uid(1)))
            ReadNewTag(P, P.Uid(1), "Grinder")
            Assert.Equal(Globals.AppState.InitializeTags, Globals.CurrentState)
            Assert.Equal("Tag Initialization", P.Text("lblWorkGroupCheckInOut"))
            ' Pumping gives the program time to write the bit to the tag before it is checked.
            P.Pump(300)
            Assert.True(EASSet(P, P.Uid(1)))

            ' Take Picture before Save Item: the item is not in the list yet.
            P.Reply("OK")
            P.Click("btnTakePicture")
            ' Each dialog is recorded as "title: text".
            Assert.StartsWith("Nothing in the list: There are no items in the list", P.Dialogs.Single)

            P.Click("btnSaveItem")
            Dim Row As DataRow = Rows("SELECT * FROM Tools WHERE TagID = @p0", P.Uid(1))(0)
            ' The new row gets the status "UnKnown", the harness's zone, and the quantity 2 typed
            ' in ReadNewTag.
            Assert.Equal({"Grinder", "UnKnown", P.Zone, "2"}, {Row("Description"), Row("Status"), Row("CurrentZone"), Row("Quantity").ToString})
            P.Click("btnSaveAll")
            ' Save All ends the session by hiding the check-in/out panel.
            Assert.False(P.Member(Of Panel)("pnlCheckInOut").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub TagInitialization_OfAKnownTag_SaysItExistsAndLeavesTheEASBit()
        Using P As New H(Db)
            P.SeedTool("Saw", Status.CheckedIn, P.Uid(2))
            P.Start()
            P.Click("TagInitializationToolStripMenuItem")
            P.Present(P.Uid(2))
            ' For a tag that is already known, the status strip names the tool's description.
            Assert.Equal("This Saw already exists", P.Text("tsslMessage"))
            ' The reader goes on to the next tag, a new one, and stops there.
            P.Present(P.Uid(3))
            ' Pumping after the reader stops lets any late write to the tag finish before the bit
            ' is checked.
            P.WaitFor(Function() Not P.Reader.AutoScanning, "the reader off")
            P.Pump(300)
            Assert.False(EASSet(P, P.Uid(2)))
        End Using
    End Sub

    <Fact>
    Public Sub Job8_DecommissionTagDeletesTheToolOfTheReadTag()
        Using P As New H(Db)
            P.SeedTool("Hammer", Status.CheckedIn, P.Uid(3))
            P.Start()
            Dim Said As New List(Of String)
            Dim T As Timer = Nothing
            ' The handler runs when the decommission window opens. It starts the box answerer
            ' first and only then presents the tag, so the confirm box ("Yes") and the done box
            ' ("OK") are both answered.
            P.Answer(Sub(F)
                         T = Boxes(Said, "Yes", "OK")
                         P.Bring(P.Uid(3))
                     End Sub)
            P.Click("DecommissionToolStripMenuItem")
            ' Disposing the timer keeps it away from any box shown later.
            T.Dispose()
            Assert.Equal({"Delete Tag: Are you sure you want to remove the tag assocation for this Hammer?",
                          "GarmeNex: Tag assocation has been deleted.  You may re-use this tag for something else"}, Said)
            Assert.Null(DBMgr.LookUpToolByTagID(P.Uid(3)))
            Assert.Equal(Globals.AppState.IDLE, Globals.CurrentState)
        End Using
    End Sub

    <Fact>
    Public Sub Job8_CancelDecommissionTurnsTheReaderOff()
        Using P As New H(Db)
            P.Start()
            P.Answer(Sub(F)
                         ' Waiting until the reader scans means the final check sees the cancel
                         ' turn the reader off, and not a reader that never started. The dialog's
                         ' Button1 cancels here.
                         P.WaitFor(Function() P.Reader.AutoScanning, "the reader on")
                         Find(Of Button)(F, "Button1").PerformClick()
                     End Sub)
            P.Click("DecommissionToolStripMenuItem")
            Assert.Equal("Looking for tag to decommission", P.Text("tsslMessage"))
            Assert.Equal(Globals.AppState.IDLE, Globals.CurrentState)
            P.WaitFor(Function() Not P.Reader.AutoScanning, "the reader off")
        End Using
    End Sub

    ' ---- 9. Reports ----

    <Fact>
    Public Sub Job9_InstalledCheckedInAndAllZonesReportsListTheirTools()
        Using P As New H(Db, False)
            ' Each tool is seeded to fall into exactly one report: Bolts is consumed with tag
            ' TAG-B, Level is checked in with quantity 0, and Ladder is checked out in another
            ' zone.
            P.SeedTool("Bolts", Status.Consumed, "TAG-B")
            P.SeedTool("Level", Status.CheckedIn, Quantity:=0)
            P.SeedTool("Ladder", Status.CheckedOut, InZone:=P.Id & "Other")
            P.Start()

            Dim Html As String = Report(P, "ItemsLeftInZoneToolStripMenuItem")
            ' The expected row holds the description, the ToolID, the TagID and the last-seen
            ' time, as the database keeps them.
            Assert.Contains("<TR><td> Bolts</td><td> " & P.Id & "Bolts</td><td> TAG-B</td><td> " & DBMgr.LookUpToolByTagID("TAG-B").LastSeenDateTime & "</td>", Html)
            Assert.Contains(P.Id & " Tester", Html)
            Assert.DoesNotContain("Level", Html)
            ' The title marker that Report appends shows the report window was titled Consumed
            ' Items.
            Assert.EndsWith("<title:Consumed Items>", Html)

            Html = Report(P, "ItemsCheckedInToolStripMenuItem")
            Assert.Contains("<TR><td> Level</td><td> " & P.WorkGroup & "</td>", Html)
            Assert.Contains("</td><td> 1</td></tr>", Html)
            Assert.DoesNotContain("Bolts", Html)

            Html = Report(P, "AllItemsAllZonesMenuItem")
            ' The all-zones report lists tools from the harness's zone and from the other zone.
            Assert.Contains("<td> Level</td><td> " & P.Zone & "</td>", Html)
            Assert.Contains("<td> Ladder</td><td> " & P.Id & "Other</td>", Html)
        End Using
    End Sub

    <Fact>
    Public Sub Job9_HistoryAndExceptionLogListTheActivity()
        Using P As New H(Db, False)
            Dim Tool As ToolRecord = P.SeedTool("Level", Status.CheckedIn)
            ' Last seen in the afternoon.
            Tool.LastSeenDateTime = Today.AddHours(15.5)
            Tool.Remarks = "Policy Violation - " & P.Id
            ' The tool's LastSeenDateTime and Remarks go into the activity record.
            Assert.True(DBMgr.InsertActivityRecord(Tool, "IN"))
            ' DateIn holds exactly the last-seen time, 15:30 today.
            Assert.Equal(Today.AddHours(15.5), Rows("SELECT DateIn FROM ActivityLog WHERE ToolID = @p0", P.Id & "Level")(0)(0))
            Tool.Remarks = "came out"
            Assert.True(DBMgr.InsertActivityRecord(Tool, "OUT"))
            P.Start()

            Dim Html As String = Report(P, "HistoryToolStripMenuItem")
            Dim Out As Integer = Html.IndexOf("<TR><td>" & P.Id & "Level</td><td> Level</td><td> " & P.WorkGroup & "</td><td> OUT</td><td> came out</td><td> " & P.Id & " Tester</td>")
            ' IndexOf returns −1 when the text is missing, so Out > 0 also proves the OUT row is
            ' there. The IN row must come later in the page.
            Assert.True(Out > 0)
            Assert.True(Html.IndexOf("<td> IN</td><td> Policy Violation") > Out)

            Html = Report(P, "ExceptionLogToolStripMenuItem")
            ' The exception log shows the record whose remark starts with "Policy Violation" and
            ' leaves out the other one.
            Assert.Contains("<TR><td> Level</td><td> " & P.Zone & "</td><td> " & P.WorkGroup & "</td>", Html)
            Assert.Contains("<td> Policy Violation - " & P.Id & "</td><td> " & P.Id & " Tester</td></tr>", Html)
            Assert.DoesNotContain("came out", Html)
        End Using
    End Sub

    <Fact>
    Public Sub Job9_TimeInZoneReportsSumTheVisits()
        Using P As New H(Db, False)
            ' In at 10:00, out at 10:45 today.
            For Each Visit In {Tuple.Create(10.0, "I"), Tuple.Create(10.75, "O")}
                ' An in at 10:00 and an out at 10:45 give a 45-minute visit, which both reports
                ' must show.
                Rows("INSERT INTO UserActivity (UserName, UserID, Zone, WorkGroup, TimeStamp, ActionCode) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                     P.Employee.FullName, P.Employee.EmployeeId, P.Zone, P.WorkGroup, Today.AddHours(Visit.Item1), Visit.Item2)
            Next
            P.Start()
            Assert.Contains("<tr><td> " & P.Id & " Tester</td><td></td><td>" & P.WorkGroup & "</td><td> 45</td>", Report(P, "TimeInZoneByEmployeeToolStripMenuItem"))
            Assert.Contains("<tr><td>" & P.WorkGroup & "</td><td>45</td></tr>", Report(P, "TimeInZoneByWorkGroupToolStripMenuItem"))
        End Using
    End Sub

    <Fact>
    Public Sub TimeInZoneReports_WithoutAZone_AskForOne()
        ' An empty LastZone leaves the program without a zone.
        Using P As New H(Db, False, "LastZone", "")
            P.Start()
            ' A reply is queued before each click, because each report shows one message box.
            P.Reply("OK")
            P.Click("TimeInZoneByEmployeeToolStripMenuItem")
            P.Reply("OK")
            P.Click("TimeInZoneByWorkGroupToolStripMenuItem")
            Assert.Equal({"GarmeNex: Please select a zone to continue", "GarmeNex: Please select a zone to continue"}, P.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub Job9_SetReportDatesLimitsTheReports()
        Using P As New H(Db, False)
            P.SeedTool("Level", Status.CheckedIn)
            P.Start()
            ' A begin date of tomorrow puts every tool seeded today outside the report range.
            P.Answer(Sub(F)
                         Find(Of DateTimePicker)(F, "dtpBeginDate").Value = Today.AddDays(1)
                         Find(Of Button)(F, "btnOK").PerformClick()
                     End Sub)
            P.Click("ReportDatesMenuItem")
            ' The chosen date is saved to the settings.
            Assert.Equal(Today.AddDays(1), H.ProgramSettings()("BeginDate"))
            Assert.DoesNotContain("Level", Report(P, "AllItemsAllZonesMenuItem"))
            Assert.DoesNotContain("Level", Report(P, "ItemsCheckedInToolStripMenuItem"))
            ' The main list of all work groups as well.
            P.ShowTab(P.WorkGroup)
            ' The date limit applies to the main list as well, so viewing all work groups leaves
            ' it empty.
            P.Click("btnViewAllWorkGroups")
            Assert.Empty(P.Member(Of ListView)("lvTemplate").Items)
        End Using
    End Sub

    ' ---- 10. Remarks, zones, work groups, settings ----

    ' Opens an editor from the menu, adds Value through it and closes it with its Done button.
    Private Shared Sub AddThrough(P As H, Item As String, Value As String, AddButton As String)
        P.Answer(Sub(F)
                     ' Single fails unless the editor has exactly one TextBox.
                     H.Find(Of TextBox)(F).Single.Text = Value
                     Find(Of Button)(F, AddButton).PerformClick()
                     Find(Of Button)(F, "btnDone").PerformClick()
                 End Sub)
        P.Click(Item)
        ' Exactly one dialog must be recorded per edit. Clearing the list lets the next call count
        ' from zero again.
        Assert.Equal(1, P.Dialogs.Count)
        P.Dialogs.Clear()
    End Sub

    <Fact>
    Public Sub Job10_EditRemarksZonesAndWorkGroups()
        Using P As New H(Db, False)
            P.Start()
            AddThrough(P, "EditRemarksToolStripMenuItem", P.Id & " no lanyard", "btnAddRemark")
            Assert.Contains(P.Id & " no lanyard", Globals.AllRemarks)
            AddThrough(P, "EditZonesMenuItem", P.Id & "Z2", "btnAddZone")
            ' A new zone is saved as a row in Zones.
            Assert.Equal(1, Rows("SELECT * FROM Zones WHERE Zone = @p0", P.Id & "Z2").Count)
            AddThrough(P, "EditWorkGroupsToolStripMenuItem", P.Id & "WG2", "btnAddWorkGroup")
            ' A new work group gets its own tab on the main window.
            Assert.Contains(P.Id & "WG2", P.Member(Of TabControl)("tcMain").TabPages.Cast(Of TabPage).Select(Function(T) T.Text))
        End Using
    End Sub

    <Fact>
    Public Sub Job10_SettingsRestartsWithTheSavedSettings()
        Using P As New H(Db, False)
            P.Start()
            P.Answer(Sub(F)
                         Find(Of TextBox)(F, "txtCartID").Text = "Cart-T2"
                         Find(Of Button)(F, "btnSave").PerformClick()
                     End Sub)
            P.Click("SettingsToolStripMenuItem")
            ' The label shows the new cart ID once the program has restarted with the saved
            ' settings.
            Assert.Equal("Cart-T2", P.Text("lblCartIdValue"))
        End Using
    End Sub

    ' ---- 11. Backup, handheld, nuke ----

    <Fact>
    Public Sub Job11_BackupSystemDumpsTheDatabaseAndCopiesThePhotos()
        Using P As New H(Db, False, "DBName", "garmenex_test")
            Dim Photos As String = NewFolder(P, "Photos"), Backup As String = NewFolder(P, "Backup")
            Try
                File.WriteAllText(Path.Combine(Photos, "p1.jpg"), "photo")
                H.ProgramSettings()("PhotoStorageLocation") = Photos
                P.Start()
                Dim Said As String = Nothing
                P.Answer(Sub(F)
                             Find(Of TextBox)(F, "txtBackUpDir").Text = Backup
                             ' Back Up is clicked twice, and both ToolTrac.BAK and
                             ' Bak_ToolTrac.BAK are expected afterwards.
                             Find(Of Button)(F, "btnBackUp").PerformClick()
                             Find(Of Button)(F, "btnBackUp").PerformClick()
                             Said = Find(Of Label)(F, "lblStatus").Text
                             F.Close()
                         End Sub)
                P.Click("BackupSystemToolStripMenuItem")
                Assert.Equal("Finished with system Backup", Said)
                ' Each backup file must begin with the dump header "PGDMP".
                Assert.StartsWith("PGDMP", File.ReadAllText(Path.Combine(Backup, "ToolTrac.BAK")))
                Assert.StartsWith("PGDMP", File.ReadAllText(Path.Combine(Backup, "Bak_ToolTrac.BAK")))
                Assert.Equal("photo", File.ReadAllText(Path.Combine(Backup, "p1.jpg")))
                ' The backup folder is saved with a trailing backslash.
                Assert.Equal(Backup & "\", H.ProgramSettings()("BackUpLocation"))
                Assert.True(DBMgr.BackUpDatabase(Path.Combine(Backup, "Direct.BAK")))
            Finally
                Directory.Delete(Photos, True)
                Directory.Delete(Backup, True)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Job11_SyncHandheldSendsTheTaggedToolsAsXml()
        Using P As New H(Db, False)
            Dim Handheld As String = NewFolder(P, "Handheld")
            Try
                P.SeedTool("Level", Status.CheckedIn, P.Uid(1))
                P.SeedTool("Rope", Status.CheckedIn, "MAN0101")
                P.SeedTool("Tarp", Status.CheckedIn)
                ' RunProgram clicks Sync Handheld and then Exit, and returns the message boxes the
                ' program printed.
                Assert.Matches("GarmeNex: [0-9]+ tools sent to the handheld", RunProgram(P, "SyncHandheldToolStripMenuItem,ExitToolStripMenuItem", Handheld))
                Dim Xml As String = File.ReadAllText(Path.Combine(Handheld, "FMEXMLTOOLS.xml"))
                Assert.Contains(P.Uid(1), Xml)
                ' Rope (tag MAN0101) and Tarp (seeded without a tag argument) must not reach the
                ' XML; only Level's tag must.
                Assert.DoesNotContain(P.Id & "Rope", Xml)
                Assert.DoesNotContain(P.Id & "Tarp", Xml)
            Finally
                Directory.Delete(Handheld, True)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Job11_NukeAllToolsEmptiesTheToolTables()
        Using P As New H(Db, False)
            P.SeedTool("Level", Status.CheckedIn)
            Assert.True(DBMgr.InsertPhotoForTool(P.Id & "Level", "/tmp/" & P.Id & ".jpg"))
            P.Start()
            ' The item is hidden, so its handler is invoked directly.
            Assert.False(P.Member(Of ToolStripItem)("NukeAllToolsToolStripMenuItem").Available)
            P.Reply("No")
            ' "No" keeps the tool; the "Yes" that follows empties Tools and PhotoInfo entirely,
            ' not just this test's rows.
            Run(P, "NukeAllToolsToolStripMenuItem_Click")
            Assert.Equal(1, Rows("SELECT * FROM Tools WHERE ToolID = @p0", P.Id & "Level").Count)
            P.Reply("Yes")
            Run(P, "NukeAllToolsToolStripMenuItem_Click")
            Assert.Equal(0, Rows("SELECT * FROM Tools").Count + Rows("SELECT * FROM PhotoInfo").Count)
        End Using
    End Sub

    ' ---- 12. About, help, exit ----

    <Fact>
    Public Sub Job12_AboutShowsTheSplashFromItsWorker()
        Using P As New H(Db, False)
            P.Start()
            Dim Worker = P.Member(Of System.ComponentModel.BackgroundWorker)("bwSplashy")
            ' Waiting for the start-up splash to finish means the handler added below sees only
            ' the run that About starts.
            P.WaitFor(Function() Not Worker.IsBusy, "the start-up splash")
            Dim Done As Boolean = False
            ' Done becomes True only when the worker finishes without an error.
            AddHandler Worker.RunWorkerCompleted, Sub(s, e) Done = e.Error Is Nothing
            P.Click("AboutToolStripMenuItem")
            P.WaitFor(Function() Done, "the splash")
        End Using
    End Sub

    <Fact>
    Public Sub Job12_UsersGuideWithoutThePdfSaysWhereItLooked()
        Using P As New H(Db, False)
            P.Start()
            P.Reply("OK")
            P.Click("UsersGuideToolStripMenuItem")
            ' The path sits after "(" with the spacing exactly as shown.
            Assert.Equal("GarmeNex: Can't find UserGuide  (" & Application.StartupPath & "\GarmeNexUserGuide.pdf.  You will have to open manually", P.Dialogs.Single)
        End Using
    End Sub

    <Fact>
    Public Sub Job12_VideoTutorialsOpensTheTutorialWindow()
        Using P As New H(Db, False)
            P.Start()
            P.Click("VideoTutorialsToolStripMenuItem")
            ' The non-modal tutorial window is the one that must open.
            Dim Help As frmVidHelp = Application.OpenForms.OfType(Of frmVidHelp).Single(Function(F) Not F.Modal)
            Help.Close()
        End Using
    End Sub

    ' Exit ends the program at once, leaving the start-up sign-in; closing the window signs out.
    <Theory>
    <InlineData("ExitToolStripMenuItem", "I")>
    <InlineData("Close", "IO")>
    Public Sub Job12_ExitAndClosingTheWindowEndTheProgram(Act As String, Logins As String)
        Using P As New H(Db, False)
            RunProgram(P, Act, "")
            Assert.Equal(Logins, String.Concat(Rows("SELECT ActionCode FROM UserActivity WHERE UserID = @p0 ORDER BY TimeStamp, ActionCode", P.Employee.EmployeeId).Cast(Of DataRow).Select(Function(R) R(0))))
        End Using
    End Sub

    ''' <summary>
    ''' GarmeNex.exe in a folder of its own (the harness's database and zone, no reader), played by
    ''' ProgramRunUser; waits for it to end by itself and returns what its message boxes said.
    ''' </summary>
    Private Shared Function RunProgram(P As H, Acts As String, Handheld As String) As String
        ' Dir is the run folder, deleted in Finally along with everything the program wrote there.
        Dim Bin As String = AppDomain.CurrentDomain.BaseDirectory, Dir As String = NewFolder(P, "Run")
        Dim Exe As String = Path.Combine(Dir, "GarmeNex.exe")
        Try
            ' Only the exe is copied, because MONO_PATH points at Bin for its assemblies.
            File.Copy(Path.Combine(Bin, "GarmeNex.exe"), Exe)
            ' The config is read from Bin (Exe.Replace(Dir, Bin) gives Bin\GarmeNex.exe.config).
            ' Provider "T", with ProgramRunUser as its type, is added and named as
            ' SQLServerProvider, so the program's connections come from ProgramRunUser.
            File.WriteAllText(Exe & ".config", File.ReadAllText(Exe.Replace(Dir, Bin) & ".config").Replace("</configuration>",
                "<system.data><DbProviderFactories><add name=""T"" invariant=""T"" description=""T"" type=""GarmeNex.Tests.ProgramRunUser, GarmeNex.Tests"" /></DbProviderFactories></system.data>" &
                "<appSettings><add key=""SQLServerProvider"" value=""T"" /></appSettings></configuration>"))
            ' Mono reads user-scoped settings from XDG_DATA_HOME/<company>/<exe>_Url_<SHA-1 of its URL>/user.config.
            Dim Hash As String = String.Concat(Security.Cryptography.SHA1.Create.ComputeHash(Text.Encoding.UTF8.GetBytes("file://" & Exe)).Select(Function(B) B.ToString("x2")))
            ' This is the user-settings folder that Mono looks up under XDG_DATA_HOME for this
            ' exe's path.
            Dim User As String = Directory.CreateDirectory(Path.Combine(Dir, "home", "GarmeNex", "GarmeNex.exe_Url_" & Hash)).FullName
            ' Even entries are setting names and odd entries their values, so {"LastZone", zone}
            ' becomes <setting name="LastZone" …><value>zone</value></setting>.
            File.WriteAllText(Path.Combine(User, "user.config"), "<configuration><userSettings><GarmeNex.My.MySettings>" &
                String.Concat({"SettingsUpgraded", "True", "SQLConnectionString", H.CS, "LastZone", P.Zone}.Select(
                    Function(S, i) If(i Mod 2 = 0, "<setting name=""" & S & """ serializeAs=""String""><value>", S & "</value></setting>"))) &
                "</GarmeNex.My.MySettings></userSettings></configuration>")
            ' Standard output is redirected because ProgramRunUser writes the text of each message
            ' box there.
            Dim Info As New ProcessStartInfo("mono", """" & Exe & """") With {.UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = Dir}
            ' GARMENEX_TEST_ACTS holds the badge followed by the acts, comma-separated, which
            ' ProgramRunUser splits into its queue.
            Dim Env() As String = {"MONO_PATH", Bin, "XDG_DATA_HOME", Path.Combine(Dir, "home"), "LANG", "en_US.UTF-8", "FTDI_SIM_PORT", "1",
                                   "GARMENEX_HANDHELD_DIR", Handheld, "GARMENEX_TEST_ACTS", P.Badge & "," & Acts}
            ' Env is read in pairs, as a name and then its value.
            For i As Integer = 0 To Env.Length - 1 Step 2
                Info.EnvironmentVariables(Env(i)) = Env(i + 1)
            Next
            Using Program As Process = Process.Start(Info)
                ' Output is read asynchronously before waiting, so a full pipe cannot stall the
                ' program while the test waits.
                Dim Said As Threading.Tasks.Task(Of String) = Program.StandardOutput.ReadToEndAsync()
                ' A run still going after 60 seconds is killed. The second wait makes sure the
                ' process has ended before ExitCode is read.
                If Not Program.WaitForExit(60000) Then Program.Kill()
                Program.WaitForExit()
                Assert.Equal(0, Program.ExitCode)
                ' Said holds every line the program printed, one line per message box.
                Return Said.Result
            End Using
        Finally
            Directory.Delete(Dir, True)
        End Try
    End Function

End Class

''' <summary>
''' GarmeNex.exe's SQL Server provider in RunProgram (the stand-in's connections), created on the
''' program's UI thread as its main window loads, that plays the user: it types the badge of
''' GARMENEX_TEST_ACTS at the start-up prompt, then, the program idle, clicks the menu items that
''' follow (or closes the window); message boxes go to standard output and are closed.
''' </summary>
Public Class ProgramRunUser
    Inherits DbProviderFactory

    ''' <summary>
    ''' DbProviderFactories finds a custom factory through a public shared Instance field. Creating
    ''' it also creates the timer below, on the thread that first touches the class.
    ''' </summary>
    Public Shared ReadOnly Instance As New ProgramRunUser
    ''' <summary>
    ''' The queue holds the badge first and then the acts; the variable must be set, or Split fails.
    ''' </summary>
    Private ReadOnly Acts As New Queue(Of String)(Environment.GetEnvironmentVariable("GARMENEX_TEST_ACTS").Split(","c))
    ''' <summary>
    ''' The timer is enabled from the start and ticks on the message loop of the thread that created
    ''' it.
    ''' </summary>
    Private WithEvents User As New Timer With {.Interval = 100, .Enabled = True}

    Public Overrides Function CreateConnection() As DbConnection
        Return SqlServerStandIn.SqlServerStandInFactory.Instance.CreateConnection()
    End Function

    Public Overrides Function CreateDataAdapter() As DbDataAdapter
        Return SqlServerStandIn.SqlServerStandInFactory.Instance.CreateDataAdapter()
    End Function

    Private Sub User_Tick(sender As Object, e As EventArgs) Handles User.Tick
        ' The top window is the last visible form in OpenForms.
        Dim Top As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(F) F.Visible)
        ' With no visible form, Top is Nothing, so Text stays Nothing, the TypeOf tests fail and
        ' nothing happens.
        Dim Text As FieldInfo = Top?.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If Text IsNot Nothing Then
            ' The printed form "title: text" is what callers of RunProgram match, for example
            ' "GarmeNex: … tools sent to the handheld".
            Console.WriteLine(Top.Text & ": " & CStr(Text.GetValue(Top)))
            Top.Close()
        ElseIf TypeOf Top Is frmReadBadge Then
            ' Each badge prompt takes the next queued entry, which is the badge at start-up.
            Top.Controls.Find("txtBadgeNumber", True)(0).Text = Acts.Dequeue()
        ElseIf TypeOf Top Is frmMain AndAlso Globals.CurrentState = Globals.AppState.IDLE AndAlso Acts.Count > 0 Then
            ' Clicked from the message loop, so that a message box it shows gets this timer's ticks.
            Dim Act As String = Acts.Dequeue()
            ' Each act names a non-public frmMain property that returns the menu item, which is
            ' then clicked. "Close" closes the window instead. Acts are run only while the program
            ' is IDLE.
            Top.BeginInvoke(New MethodInvoker(Sub() If Act = "Close" Then Top.Close() Else CType(GetType(frmMain).GetProperty(Act, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Top), ToolStripItem).PerformClick()))
        End If
    End Sub
End Class
