Imports System.Configuration
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports GarmeNex
Imports Xunit

''' <summary>
''' The program's smaller windows, each driven through its controls on data, never reaching a
''' message box. They share one class so that no two forms are built on different threads.
''' </summary>
Public Class FormsTests
    Implements IClassFixture(Of ProgramDatabase)

    ''' <summary>
    ''' The fixture xUnit shares among this class's tests. It starts unconnected, and only the tests
    ''' that need the database call Db.Connect, so the other form tests run without PostgreSQL.
    ''' </summary>
    Private ReadOnly Db As ProgramDatabase

    Public Sub New(Db As ProgramDatabase)
        Me.Db = Db
    End Sub

    ''' <summary>
    ''' Searches the whole control tree (the True argument) and takes the first control with that
    ''' name. A missing name fails with IndexOutOfRangeException on the empty array, and a control
    ''' of another type fails with InvalidCastException.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(Frm As Form, Name As String) As T
        Return CType(Frm.Controls.Find(Name, True)(0), T)
    End Function

    ''' <summary>
    ''' PerformClick raises Click only when the button can be selected, which is why each test shows
    ''' its form first. DoEvents then handles the messages the click handler queued before the test
    ''' checks the result.
    ''' </summary>
    Private Shared Sub Click(Frm As Form, Name As String)
        Find(Of Button)(Frm, Name).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The settings indexer returns Object, so Equal(9, Settings()("MessageTimeOutSeconds")) passes
    ''' only when the setting holds the Integer 9, not the text "9".
    ''' </summary>
    Private Shared Function Settings() As ApplicationSettingsBase
        Return ProgramHarness.ProgramSettings()
    End Function

    ''' <summary>
    ''' Encodes a blank bitmap as PNG. The image tests compare only the decoded size, so the pixels
    ''' do not matter.
    ''' </summary>
    Private Shared Function PngBytes(Width As Integer, Height As Integer) As Byte()
        Using Bmp As New Bitmap(Width, Height), Ms As New MemoryStream
            Bmp.Save(Ms, Imaging.ImageFormat.Png)
            Return Ms.ToArray
        End Using
    End Function

    ''' <summary>
    ''' The setup form is expected to copy its controls into the settings, persist them and dispose
    ''' itself on Save. The Finally block resets the settings so no later test sees the edited
    ''' values, and the last assertion confirms CartID is back at its default.
    ''' </summary>
    <Fact>
    Public Sub Setup_SavesEditedSettings()
        Dim Frm As New frmSetup
        Try
            Frm.Show()
            Find(Of TextBox)(Frm, "txtCartID").Text = "Cart-A2"
            Find(Of ComboBox)(Frm, "cboReaderType").Text = "L400"
            Find(Of TextBox)(Frm, "txtMessageTimeOutSeconds").Text = "9"
            Find(Of CheckBox)(Frm, "chkUseMachineVision").Checked = True
            Click(Frm, "btnSave")

            Assert.True(Frm.IsDisposed)
            Assert.Equal("Cart-A2", Settings()("CartID"))
            Assert.Equal("L400", Settings()("ReaderType"))
            Assert.Equal(9, Settings()("MessageTimeOutSeconds"))
            Assert.Equal(True, Settings()("UseMachineVision"))

            ' Saved: a new instance of the settings class reads them back from user.config.
            Dim Saved As ApplicationSettingsBase = CType(Activator.CreateInstance(Settings().GetType()), ApplicationSettingsBase)
            Assert.Equal("Cart-A2", Saved("CartID"))
            Assert.Equal(9, Saved("MessageTimeOutSeconds"))
        Finally
            Settings.Reset()
        End Try
        Assert.Equal("Cart1", Settings()("CartID"))
    End Sub

    <Fact>
    Public Sub ReportDates_SetsBeginAndEndDate()
        Dim Frm As New frmReportDates
        Try
            Frm.Show()
            ' The begin value carries an afternoon time, but the saved BeginDate is expected at
            ' midnight, so the form must keep only the date part.
            Find(Of DateTimePicker)(Frm, "dtpBeginDate").Value = New Date(2024, 3, 1, 15, 30, 0)
            Find(Of DateTimePicker)(Frm, "dtpEndDate").Value = New Date(2024, 3, 31)
            Click(Frm, "btnOK")

            Assert.Equal(New Date(2024, 3, 1), Settings()("BeginDate"))
            Assert.Equal(New Date(2024, 3, 31), Settings()("EndDate"))
        Finally
            Settings.Reset()
        End Try
    End Sub

    <Fact>
    Public Sub SplashTrans_ShowsTheVersion()
        Dim Frm As New frmSplashTrans
        Frm.Show()
        Assert.Equal("Version:  " & GetType(frmSplashTrans).Assembly.GetName.Version.ToString, Find(Of Label)(Frm, "lblVersion").Text)
        Frm.Close()
    End Sub

    <Fact>
    Public Sub WaitForBadgeTag_CancelClosesWithoutAUser()
        ' Cleared first, so the final Null check reflects what Cancel did rather than a user an
        ' earlier test left behind.
        Globals.CurrentUserCheckingInOut = Nothing
        Dim Frm As New frmWaitForBadgeTag
        Frm.Show()
        Click(Frm, "btnCancel")
        Assert.True(Frm.IsDisposed)
        Assert.Null(Globals.CurrentUserCheckingInOut)
    End Sub

    <Fact>
    Public Sub ShowPhotoLarge_LoadsThePhotoFile()
        Dim PhotoPath As String = Path.Combine(Path.GetTempPath, "A2Photo" & Guid.NewGuid.ToString("N") & ".png")
        File.WriteAllBytes(PhotoPath, PngBytes(64, 48))
        Dim Frm As New frmShowPhotoLarge(PhotoPath)
        Dim Pic As PictureBox = Find(Of PictureBox)(Frm, "picPhoto")
        Dim Loaded As Boolean = False
        ' LoadCompleted is raised when the background load ends, whether or not it succeeded. The
        ' flag only ends the wait below.
        AddHandler Pic.LoadCompleted, Sub() Loaded = True
        Try
            ' The picture box loads the file in the background, showing a placeholder until then.
            Frm.Show()
            ' The completion arrives through the message loop, so the wait pumps messages. After
            ' ten seconds it gives up, and the size check fails instead of the test hanging.
            Dim Until As Date = Now.AddSeconds(10)
            Do While Not Loaded AndAlso Now < Until
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
            Assert.Equal(New Size(64, 48), Pic.Image.Size)
        Finally
            Frm.Close()
            File.Delete(PhotoPath)
        End Try
    End Sub

    <Fact>
    Public Sub WebBrowser_HoldsTheReportUnderItsTitle()
        Dim Html As String = "<html><body><h1>Items left in Zone</h1></body></html>"
        Dim Frm As New frmWebBrowser(Html, "Consumed Items")
        Frm.Show()
        Assert.Equal("Consumed Items", Frm.Text)
        Assert.Equal(Html, Frm.ReportHtml)
        Frm.Close()
    End Sub

    <Fact>
    Public Sub ImageError_ShowsTheObjectImageAndMessage()
        Dim Obj As New Newton.ToolObject With {.toolID = 77, .toolImage = PngBytes(32, 24)}
        Dim Frm As New frmImageError(Obj, "This tool (77) can't be found in the database.")
        Frm.Show()
        Assert.Equal(New Size(32, 24), Find(Of PictureBox)(Frm, "picTool").Image.Size)
        Assert.Equal("This tool (77) can't be found in the database.", Find(Of Label)(Frm, "lblMessage").Text)
        Click(Frm, "btnOK")
        Assert.True(Frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub VidHelp_ListsTheTutorials()
        ' An empty file with the .wmv extension in the program's folder is enough, because the
        ' form is expected to list such files by name when it loads.
        Dim Video As String = Path.Combine(Application.StartupPath, "VidHelpTest.wmv")
        File.WriteAllBytes(Video, New Byte() {})
        Dim Frm As New frmVidHelp
        Try
            Frm.Show()
        Finally
            ' The list is filled while Show loads the form, so the file can be deleted before the
            ' assertion. It is deleted even if Show throws.
            File.Delete(Video)
        End Try
        Assert.Contains("VidHelpTest.wmv", Find(Of ListBox)(Frm, "lstVideos").Items.Cast(Of String))
        Click(Frm, "btnClose")
        Assert.True(Frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub EditZone_AddsAndRemovesAZone()
        Db.Connect()
        ' Mod binds tighter than &, so the name is A2Z plus the last eight digits of the tick
        ' count without leading zeros: ticks ending 1267890123 give A2Z67890123, and ticks ending
        ' 00012345 give A2Z12345.
        Dim Zone As String = "A2Z" & Now.Ticks Mod 100000000
        Dim Frm As New frmEditZone
        Frm.Show()
        Dim Zones As ListBox = Find(Of ListBox)(Frm, "lstZones")

        Find(Of TextBox)(Frm, "txtNewZone").Text = Zone
        Click(Frm, "btnAddZone")
        Assert.Contains(Zone, Zones.Items.Cast(Of String))
        Assert.Contains(Zone, Globals.AllZones)

        ' The new zone is selected before Remove is clicked, so the form is expected to remove the
        ' selected entry.
        Zones.SelectedItem = Zone
        Click(Frm, "btnRemoveZone")
        Assert.DoesNotContain(Zone, Zones.Items.Cast(Of String))
        Frm.Close()
    End Sub

    <Fact>
    Public Sub EditWorkGroups_AddsAndRemovesAWorkGroup()
        Db.Connect()
        Dim WorkGroup As String = "A2 WG " & Now.Ticks
        Dim Frm As New frmEditWorkGroups
        Frm.Show()
        Dim WorkGroups As ListBox = Find(Of ListBox)(Frm, "lstWorkGroups")

        Find(Of TextBox)(Frm, "txtNewWorkGroup").Text = WorkGroup
        Click(Frm, "btnAddWorkGroup")
        Assert.Contains(WorkGroup, WorkGroups.Items.Cast(Of String))
        Assert.Contains(WorkGroup, Globals.AllWorkGroups)

        WorkGroups.SelectedItem = WorkGroup
        Click(Frm, "btnRemoveWorkGroup")
        Assert.DoesNotContain(WorkGroup, WorkGroups.Items.Cast(Of String))
        Frm.Close()
    End Sub

    <Fact>
    Public Sub EditToolRecord_SavesTheEditedTool()
        Db.Connect()
        Dim Id As String = "A2T" & Now.Ticks
        Dim Tool As New ToolRecord(Id, "Torque Wrench") With {.TagID = Id, .Quantity = 1, .CurrentZone = "Z1",
            .LastUser = New EmployeeRecord("A2EMP", "User", "Test", "A2EMP")}
        Globals.DBMgr.InsertTool(Tool)
        Globals.AllZones = New List(Of String) From {"Z1", "Z2"}
        Globals.AllWorkGroups = New List(Of String) From {"WG1"}
        Try
            ' The tool was inserted straight through DBMgr, and the form gets the record as read
            ' back, so it edits what the database holds.
            Dim Frm As New frmEditToolRecord(Globals.DBMgr.LookupToolByToolID(Id))
            Frm.Show()
            Find(Of TextBox)(Frm, "txtDescription").Text = "Torque Wrench 50Nm"
            ' The status is picked as the text CheckedIn and must come back as
            ' ToolStatusEnum.CheckedIn; likewise, the quantity text 3 must come back as the number
            ' 3.
            Find(Of ComboBox)(Frm, "cboStatus").SelectedItem = "CheckedIn"
            Find(Of ComboBox)(Frm, "cboZone").Text = "Z2"
            Find(Of TextBox)(Frm, "txtQuantity").Text = "3"
            Click(Frm, "btnSave")
            Assert.True(Frm.IsDisposed)

            Dim Saved As ToolRecord = Globals.DBMgr.LookupToolByToolID(Id)
            Assert.Equal("Torque Wrench 50Nm", Saved.Description)
            Assert.Equal(ToolRecord.ToolStatusEnum.CheckedIn, Saved.ToolStatus)
            Assert.Equal("Z2", Saved.CurrentZone)
            Assert.Equal(3, Saved.Quantity)
        Finally
            ' TagID was set to the same Id, so this cleanup reaches the tool even when an
            ' assertion has failed.
            Globals.DBMgr.DecommissionTag(Id)
        End Try
    End Sub

End Class

''' <summary>
''' The program's database on the local PostgreSQL of stubs/pg.sh, started for the tests when it
''' is not running, and stopped again when the last test class using it is done (classes run in
''' parallel). Connect gives the program its DBMgr.
''' </summary>
Public Class ProgramDatabase
    Implements IDisposable

    ' The tests' own database beside the one the start command's program uses (stubs/pg.sh).
    Public Const ConnectionString As String = "Host=127.0.0.1;Port=5439;Database=garmenex_test;Username=garmenex_test;Password=garmenex_test"

    ''' <summary>
    ''' One lock for all fixture instances in the process, since test classes run in parallel and
    ''' share Users, Started and Globals.DBMgr.
    ''' </summary>
    Private Shared ReadOnly Gate As New Object
    ''' <summary>
    ''' The number of fixture instances that have called Connect and are not yet disposed. Dispose
    ''' stops the server only when this count reaches zero.
    ''' </summary>
    Private Shared Users As Integer
    ''' <summary>
    ''' True only when this process found the server stopped and started it, so a server that was
    ''' already running is left running.
    ''' </summary>
    Private Shared Started As Boolean
    Private Counted As Boolean
    ''' <summary>
    ''' Stays Nothing when no stubs/pg.sh is found. Connect then skips the server and only sets up
    ''' DBMgr.
    ''' </summary>
    Private ReadOnly PgScript As String

    Public Sub New()
        Dim Dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' Walks up from the test output folder until a folder holding stubs/pg.sh is found, or
        ' past the root, where Dir becomes Nothing.
        Do Until Dir Is Nothing OrElse File.Exists(Path.Combine(Dir.FullName, "stubs", "pg.sh"))
            Dir = Dir.Parent
        Loop
        If Dir IsNot Nothing Then PgScript = Path.Combine(Dir.FullName, "stubs", "pg.sh")
    End Sub

    Private Function RunPg(Command As String) As Integer
        ' GARMENEX_PG_DB is set only in the child's environment and points the script at
        ' garmenex_test. The call blocks until the script exits.
        Dim Info As New ProcessStartInfo("bash", """" & PgScript & """ " & Command) With {.UseShellExecute = False}
        Info.EnvironmentVariables("GARMENEX_PG_DB") = "garmenex_test"
        Using P As Process = Process.Start(Info)
            P.WaitForExit()
            Return P.ExitCode
        End Using
    End Function

    Public Sub Connect()
        SyncLock Gate
            If Not Counted Then
                Counted = True
                Users += 1
                If PgScript IsNot Nothing Then
                    ' A non-zero status means the server is down, so this instance takes ownership
                    ' of the start. Start must then exit 0 whether or not the server was already
                    ' up.
                    Started = RunPg("status") <> 0
                    Assert.Equal(0, RunPg("start"))
                End If
            End If
            If Globals.DBMgr Is Nothing Then
                Globals.DBMgr = New DBControl(ConnectionString)
                ' DBControl shows its status on the program's default frmMain (My.Forms), here a
                ' hidden form of its own whose start-up badge prompt would open 3 s later.
                Const ALL As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Instance
                ' Forms is a shared property, hence GetValue(Nothing). The m_frmMain field is read
                ' instead of the frmMain property, because that property would create the form
                ' when none exists.
                Dim Forms As Object = GetType(frmMain).Assembly.GetType("GarmeNex.My.MyProject").GetProperty("Forms", ALL).GetValue(Nothing)
                Dim Hidden As Object = Forms.GetType.GetField("m_frmMain").GetValue(Forms)
                If Hidden IsNot Nothing Then CType(GetType(frmMain).GetProperty("tmrStartUp", ALL).GetValue(Hidden), Timer).Enabled = False
            End If
        End SyncLock
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SyncLock Gate
            ' An instance that never called Connect was never counted, so it does not decrement.
            If Counted Then Users -= 1
            If Users = 0 AndAlso Started Then
                RunPg("stop")
                Started = False
            End If
        End SyncLock
    End Sub
End Class
