Imports System.Configuration
Imports System.Data.Common
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports GarmeNex
Imports Xunit

''' <summary>
''' The parts that nothing opened before, each started the way a user starts it: the
''' handheld sync, the tool file load and the handheld log viewer from the Settings window, and the
''' tool editor by double-clicking the main list. The handheld database is SQLite under the SQL
''' Server Compact name, the handheld a folder (stubs/ActiveSync).
''' </summary>
Public Class JoinedPartsTests
    Implements IClassFixture(Of ProgramDatabase), IDisposable

    Private Const PgConnection As String = ProgramDatabase.ConnectionString
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own temp
    ''' folder, named with a GUID so that no two runs share one. Dispose deletes it.
    ''' </summary>
    Private ReadOnly Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, "J" & Guid.NewGuid.ToString("N"))).FullName

    ''' <summary>
    ''' Db.Connect runs before every test here, because the fixture is shared while the class is
    ''' constructed again for each test.
    ''' </summary>
    Public Sub New(Db As ProgramDatabase)
        Db.Connect()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete also removes whatever the program left in Dir, such as TOOLS.OLD
        ' after the tool file load.
        Directory.Delete(Dir, True)
    End Sub

    Private Shared Function Settings() As ApplicationSettingsBase
        ' Tests write settings by key through this indexer and undo them with Reset in their
        ' Finally blocks.
        Return ProgramHarness.ProgramSettings()
    End Function

    ''' <summary>
    ''' 001_GarmeNex/db/handheld.sql of the checkout this file was built from.
    ''' </summary>
    Private Shared Function HandHeldSchema(<CallerFilePath> Optional Here As String = "") As String
        ' CallerFilePath fills Here at compile time with this source file's path, so the schema is
        ' found two folders up in the source tree and not beside the test binaries.
        Return Path.Combine(Path.GetDirectoryName(Here), "..", "..", "001_GarmeNex", "db", "handheld.sql")
    End Function

    Private Shared Function Find(Of T As Control)(Frm As Form, Name As String) As T
        ' Controls.Find with True searches nested containers. Indexing (0) throws when no control
        ' has the name, so a renamed control fails the test at once; when several controls share
        ' the name, the first is used.
        Return CType(Frm.Controls.Find(Name, True)(0), T)
    End Function

    ''' <summary>
    ''' One SQL statement through a registered provider, values as @p0, @p1...; the first value back.
    ''' </summary>
    Private Shared Function Sql(Invariant As String, Connection As String, Text As String, ParamArray Values() As Object) As Object
        ' The factory is chosen by invariant name, so one helper reaches both the handheld
        ' database ("System.Data.SqlServerCe.4.0") and the program database ("SqlServerStandIn").
        Using Conn As DbConnection = DbProviderFactories.GetFactory(Invariant).CreateConnection
            Conn.ConnectionString = Connection
            Conn.Open()
            Using Cmd As DbCommand = Conn.CreateCommand
                Cmd.CommandText = Text
                ' Values(i) becomes @p{i}, so one value can serve several placeholders: "VALUES
                ' (@p0, 'Tool', @p0)" with a single Id binds it twice. With no values the loop
                ' does not run.
                For i As Integer = 0 To Values.Length - 1
                    Dim P As DbParameter = Cmd.CreateParameter
                    P.ParameterName = "@p" & i
                    P.Value = Values(i)
                    Cmd.Parameters.Add(P)
                Next
                ' Only the first column of the first row comes back, and callers ignore it for
                ' DDL, INSERT and DELETE. The COUNT(*) checks compare it with 1L.
                Return Cmd.ExecuteScalar
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs Act while a timer closes each message box that opens (keeping its text) and hands each
    ''' other new window to Answer.
    ''' </summary>
    Private Shared Function Answering(Act As Action, Optional Answer As Action(Of Form) = Nothing) As List(Of String)
        Dim Texts As New List(Of String)
        ' Forms already open before Act, such as the Settings window, go into Known, so the timer
        ' neither closes nor answers them.
        Dim Known As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        ' A WinForms timer ticks on the UI thread whenever a message loop runs. The modal dialogs
        ' and message boxes that Act opens run such loops, so they are answered while Act is still
        ' blocked inside them.
        Using Tmr As New Timer With {.Interval = 100}
            AddHandler Tmr.Tick, Sub()
                                     ' ToList takes a copy because closing a form changes
                                     ' OpenForms during the loop.
                                     For Each Frm As Form In Application.OpenForms.Cast(Of Form).ToList
                                         ' OrElse means an invisible form is never added to Known,
                                         ' so a later tick picks it up once it shows. Known.Add
                                         ' returns False for a form already handled, so each form
                                         ' is dealt with once.
                                         If Not Frm.Visible OrElse Not Known.Add(Frm) Then Continue For
                                         ' A form with a private msgbox_text field is taken as
                                         ' Mono's message box. Its text is read by reflection
                                         ' before the form is closed, which stands in for clicking
                                         ' it away.
                                         Dim Text As FieldInfo = Frm.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                                         If Text IsNot Nothing Then
                                             Texts.Add(CStr(Text.GetValue(Frm)))
                                             Frm.Close()
                                         ElseIf Answer IsNot Nothing Then
                                             Answer(Frm)
                                         End If
                                     Next
                                 End Sub
            Tmr.Start()
            Act()
        End Using
        Return Texts
    End Function

    ''' <summary>
    ''' Shows the Settings window, clicks one of its buttons, and closes it again.
    ''' </summary>
    Private Shared Function ClickInSetup(Button As String) As List(Of String)
        ' The window is shown modelessly so that the button's handler runs with a message loop
        ' available to Answering's timer.
        Dim Frm As New frmSetup
        Frm.Show()
        Try
            ' PerformClick runs the Click handler synchronously; the list returned holds the
            ' message boxes shown during it, in order.
            Return Answering(Sub() Find(Of Button)(Frm, Button).PerformClick())
        Finally
            ' The window is closed even when Find throws for a missing button.
            Frm.Close()
        End Try
    End Function

    <Fact>
    Public Sub Setup_SyncHandHeld_FillsTheHandheldDatabaseAndFetchesItsLogs()
        Dim Sdf As String = Path.Combine(Dir, "mobile.sdf")
        Dim HandHeld As String = Directory.CreateDirectory(Path.Combine(Dir, "handheld")).FullName
        ' The log goes into the test binaries' folder after the sync, so a GUID keeps it from
        ' matching a log left there by another run.
        Dim LogName As String = "Log_J" & Guid.NewGuid.ToString("N") & ".txt"
        ' The handheld's database with the program's schema for it, and a log the handheld wrote.
        Sql("System.Data.SqlServerCe.4.0", "Data Source=" & Sdf, File.ReadAllText(HandHeldSchema))
        File.WriteAllText(Path.Combine(HandHeld, LogName), "scanned")
        ' Now.Ticks gives a ToolID unlikely to clash with earlier runs; the same value serves as
        ' the TagID.
        Dim Id As String = "J" & Now.Ticks
        Globals.DBMgr.InsertTool(New ToolRecord(Id, "Jack's wrench") With {.TagID = Id, .Quantity = 1})
        ' The tag association is written straight to the program database; the Finally block
        ' deletes it again.
        Sql("SqlServerStandIn", PgConnection, "INSERT INTO TagAssoc (TagID, AssetType, AssetID) VALUES (@p0, 'Tool', @p0)", Id)
        Settings()("SQLConnectionString") = PgConnection
        Settings()("CE_DB_Location") = Sdf
        Environment.SetEnvironmentVariable("GARMENEX_HANDHELD_DIR", HandHeld)
        Try
            ' Exactly one message box, with this text, also shows that no error box came up during
            ' the sync.
            Assert.Equal({"Handheld device is now synchronized"}, ClickInSetup("btnSyncHandHeld"))

            Assert.Equal("Jack's wrench", Sql("System.Data.SqlServerCe.4.0", "Data Source=" & Sdf, "SELECT Description FROM Tools WHERE ToolID = @p0", Id))
            ' The tool has no out-of-service date: none on the handheld either.
            Assert.Equal(1L, Sql("System.Data.SqlServerCe.4.0", "Data Source=" & Sdf, "SELECT COUNT(*) FROM Tools WHERE ToolID = @p0 AND OutServiceDate IS NULL", Id))
            ' The sync copies both the tool and its tag association into the handheld database.
            Assert.Equal(Id, Sql("System.Data.SqlServerCe.4.0", "Data Source=" & Sdf, "SELECT AssetID FROM TagAssoc WHERE TagID = @p0", Id))
            ' The database file now sits in the handheld folder. The log has been moved off the
            ' handheld and kept, with its content, in the binaries' folder.
            Assert.True(File.Exists(Path.Combine(HandHeld, "mobile.sdf")))
            Assert.False(File.Exists(Path.Combine(HandHeld, LogName)))
            Assert.Equal("scanned", File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, LogName)))

            ' The sync window builds its controls once, so its progress bar is the one shown.
            Dim Sync As New frmSynchHandHeld
            Dim Bars As Integer = 0
            ' The count is taken in FormClosing, while the controls still exist; a second
            ' ProgressBar would mean the controls had been built twice.
            AddHandler Sync.FormClosing, Sub() Bars = ProgramHarness.Find(Of ProgressBar)(Sync).Count()
            ' Opening the sync window on its own runs a whole sync and reports it in the same
            ' single message.
            Assert.Equal({"Handheld device is now synchronized"}, Answering(Sub() Sync.Show()))
            Assert.Equal(1, Bars)
        Finally
            ' Cleanup clears the variable and the settings, then removes the association, the tool
            ' and the copied log, so the next run starts empty.
            Environment.SetEnvironmentVariable("GARMENEX_HANDHELD_DIR", Nothing)
            Settings.Reset()
            Sql("SqlServerStandIn", PgConnection, "DELETE FROM TagAssoc WHERE TagID = @p0", Id)
            Globals.DBMgr.DecommissionTag(Id)
            File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, LogName))
        End Try
    End Sub

    <Fact>
    Public Sub Setup_LoadToolTable_ImportsTheToolFileIntoCatID()
        Dim Utc As String = "JU" & Now.Ticks
        ' The first line has too few fields and must be skipped quietly. On the second line the
        ' date field "never" is expected back as 1 January 1800 in CalDueDate.
        File.WriteAllText(Path.Combine(Dir, "tools.txt"), "short line" & vbCrLf &
            String.Join(vbTab, Utc, "SN-7", "CAT-7", "Acme", "P-7", "3/1/2024", "never", "", "", "5", "A", "S-7", "OK", "365", "Torque Wrench") & vbCrLf)
        ' Folder and file name together point the loader at Dir\tools.txt.
        Settings()("ToolFilePath") = Dir
        Settings()("ToolFileName") = "tools.txt"
        Try
            ' Empty means no message box at all, not even for the short line.
            Assert.Empty(ClickInSetup("btnLoadToolTable"))

            Assert.Equal("Torque Wrench", Sql("SqlServerStandIn", PgConnection, "SELECT Description FROM CatID WHERE UTCNumber = @p0", Utc))
            ' The date comes back as text in the current culture's short format, so "3/1/2024"
            ' read as 1 March 2024 is compared through ToShortDateString.
            Assert.Equal(New Date(2024, 3, 1).ToShortDateString, Sql("SqlServerStandIn", PgConnection, "SELECT LastCalDate FROM CatID WHERE UTCNumber = @p0", Utc))
            Assert.Equal(New Date(1800, 1, 1).ToShortDateString, Sql("SqlServerStandIn", PgConnection, "SELECT CalDueDate FROM CatID WHERE UTCNumber = @p0", Utc))
            ' The loaded file is kept as TOOLS.OLD.
            Assert.Equal({"TOOLS.OLD"}, Directory.GetFiles(Dir).Select(Function(F) Path.GetFileName(F)))

            ' The loading window builds its controls once, so its progress bar is the one shown.
            Dim Loader As New frmLoadToolTable
            Dim Bars As Integer = 0
            ' Shown again, with tools.txt already renamed, the loader still shows no message box.
            ' Its progress bars are counted as it closes.
            AddHandler Loader.FormClosing, Sub() Bars = ProgramHarness.Find(Of ProgressBar)(Loader).Count()
            Assert.Empty(Answering(Sub() Loader.Show()))
            Assert.Equal(1, Bars)
        Finally
            ' The settings and the CatID row are removed whether the test passes or not.
            Settings.Reset()
            Sql("SqlServerStandIn", PgConnection, "DELETE FROM CatID WHERE UTCNumber = @p0", Utc)
        End Try
    End Sub

    <Fact>
    Public Sub Setup_HandheldLogs_ShowsTheSelectedLog()
        Dim LogName As String = "Log_J" & Guid.NewGuid.ToString("N") & ".txt"
        ' The log is written straight into the folder the viewer reads its logs from.
        Dim LogFile As String = Path.Combine(frmViewLogs.DesktopDirectory, LogName)
        File.WriteAllText(LogFile, "tool 7 seen")
        Try
            ' The button opens the viewer modelessly, so the click returns with it still open and
            ' no message boxes.
            Assert.Empty(ClickInSetup("btnViewLogs"))

            ' Single fails if the viewer did not open or opened twice.
            Dim Viewer As frmViewLogs = Application.OpenForms.OfType(Of frmViewLogs).Single
            Dim Tree As TreeView = Find(Of TreeView)(Viewer, "tvLogs")
            ' The tree files logs under their creation time, so the expected year and month come
            ' from the file itself and not from today's date.
            Dim Created As Date = File.GetCreationTime(LogFile)
            ' Root, year, English month name, then the file.
            Assert.Equal("HandHeld Log Files", Tree.Nodes(0).Text)
            ' The month node is matched by its English name under the invariant culture, whatever
            ' the machine's culture is.
            Dim Month As TreeNode = Tree.Nodes(0).Nodes.Cast(Of TreeNode).Single(Function(N) N.Text = Created.Year.ToString).Nodes.Cast(Of TreeNode).Single(Function(N) N.Text = Created.ToString("MMMM", Globalization.CultureInfo.InvariantCulture))
            ' A file node's Tag holds the file's path. Selecting the node makes the viewer load
            ' that file into rtbLogs.
            Tree.SelectedNode = Month.Nodes.Cast(Of TreeNode).Single(Function(N) CStr(N.Tag).EndsWith(LogName))
            Assert.Equal("tool 7 seen", Find(Of RichTextBox)(Viewer, "rtbLogs").Text)
            ' The viewer keeps no hold on the file it showed.
            Using New FileStream(LogFile, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            End Using
            Viewer.Close()
        Finally
            ' The log is written to the real desktop folder, so it is deleted there in every case.
            File.Delete(LogFile)
        End Try
    End Sub

    <Fact>
    Public Sub MainList_DoubleClick_EditsTheToolAndReloadsTheList()
        Dim Id As String = "J" & Now.Ticks
        Globals.DBMgr.InsertTool(New ToolRecord(Id, "Old name") With {.TagID = Id, .Quantity = 1, .CurrentZone = "JZone",
            .CurrentWorkGroup = "JWG", .ToolStatus = ToolRecord.ToolStatusEnum.CheckedIn})
        ' The known zones and work groups are made to contain exactly the tool's zone and work
        ' group.
        Globals.AllZones = New List(Of String) From {"JZone"}
        Globals.AllWorkGroups = New List(Of String) From {"JWG"}
        Globals.CurrentWorkGroup = "JWG"
        ' The main window is built but never shown, which is why it is disposed and not closed.
        Dim Main As New frmMain
        Try
            ' The zone label is set to the tool's zone, as if the user had chosen JZone.
            Find(Of Label)(Main, "lblZoneValue").Text = "JZone"
            Dim List As ListView = Find(Of ListView)(Main, "lvTemplate")
            ' Mono's list keeps a selection only once it has its window.
            Dim Created As IntPtr = List.Handle
            ' The line above reads Handle only to create the list's window. Tag carries the
            ' ToolRecord that the double-click handler edits.
            List.Items.Add(New ListViewItem(Id) With {.Tag = Globals.DBMgr.LookupToolByToolID(Id)}).Selected = True

            ' OnDoubleClick is Protected, so it is invoked by reflection to raise DoubleClick as a
            ' real double-click would. The editor it opens is handed to the second lambda.
            Assert.Empty(Answering(Sub() GetType(Control).GetMethod("OnDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(List, {EventArgs.Empty}),
                                   Sub(Editor)
                                       Find(Of TextBox)(Editor, "txtDescription").Text = "New name"
                                       Find(Of Button)(Editor, "btnSave").PerformClick()
                                   End Sub))

            Assert.Equal("New name", Globals.DBMgr.LookupToolByToolID(Id).Description)
            ' After the reload, SubItems(1) holds the description; Single also checks that the
            ' reload left one row for the tool.
            Assert.Equal("New name", List.Items.Cast(Of ListViewItem).Single(Function(I) I.Text = Id).SubItems(1).Text)
        Finally
            Main.Dispose()
            ' DecommissionTag removes the tool this test inserted.
            Globals.DBMgr.DecommissionTag(Id)
        End Try
    End Sub

End Class
