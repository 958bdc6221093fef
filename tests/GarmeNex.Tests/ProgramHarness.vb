Imports System.Configuration
Imports System.Data.Common
Imports System.Globalization
Imports System.Reflection
Imports System.Windows.Forms
Imports GarmeNex
Imports Xunit

''' <summary>
''' GarmeNex's main window for one test, run as on this machine: the program's settings (the local
''' PostgreSQL, an S002 reader played by ReaderSim through the FTDI stand-in, then the test's own
''' values), a zone, work group and employee badge of the test's own (names start with Id; every
''' row naming Id is deleted again), frmMain shown on the test's thread and pumped until a
''' condition holds, dialogs answered from a timer, frmMain's controls and handlers reached by
''' name. Dispose ends the reader and ReaderSim and closes the window without the program's
''' FormClosing handler, whose End would end the test run.
''' </summary>
Public Class ProgramHarness
    Implements IDisposable

    Public Const CS As String = ProgramDatabase.ConnectionString
    Private Const ALL As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance

    Public ReadOnly Id As String = "T" & Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper
    Public ReadOnly Zone As String = Id & "Z"
    Public ReadOnly WorkGroup As String = Id & "WG"
    ' Nine digits: the badge dialog looks a badge up as soon as nine are typed.
    Public ReadOnly Badge As String = CStr(New Random().Next(100000000, 999999999))
    Public ReadOnly Employee As New EmployeeRecord(GenerateMD5Hash(Badge), "Tester", Id, Badge)
    Public ReadOnly Sim As ReaderSimProcess
    Public ReadOnly Main As frmMain
    ' "caption: text" of each dialog answered, in order.
    Public ReadOnly Dialogs As New List(Of String)

    Private ReadOnly Answers As New Queue(Of Action(Of Form))
    ' When each dialog showing (a window handle: a dialog shown again gets a new one) was answered.
    Private ReadOnly Answered As New Dictionary(Of IntPtr, Date)
    Private WithEvents DialogTimer As New Timer With {.Interval = 20}
    Private Unanswered As Date = Date.MaxValue
    Private Unexpected As String
    Private ReadOnly Culture As CultureInfo = CultureInfo.CurrentCulture

    ''' <summary>
    ''' Settings: setting name, value, name, value... WithReader False points the FTDI stand-in
    ''' at a port where no reader listens.
    ''' </summary>
    Public Sub New(Db As ProgramDatabase, ParamArray Settings() As Object)
        Me.New(Db, True, Settings)
    End Sub

    Public Sub New(Db As ProgramDatabase, WithReader As Boolean, ParamArray Settings() As Object)
        Db.Connect()
        ' The program writes dates in its culture's order; the database reads month/day/year.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
        Dim S As ApplicationSettingsBase = ProgramSettings()
        S.Reset()
        S("SQLConnectionString") = CS
        S("SettingsUpgraded") = True
        S("MessageTimeOutSeconds") = 60
        S("LastZone") = Zone
        For i As Integer = 0 To Settings.Length - 2 Step 2
            S(CStr(Settings(i))) = Settings(i + 1)
        Next
        Globals.CurrentState = Globals.AppState.EmployeeBadge
        Globals.CurrentUsers = Nothing
        Globals.CurrentUserCheckingInOut = Nothing
        Globals.ReadBadge = Nothing
        Globals.VideoCam = Nothing
        Globals.IsReadOnly = False
        ' The program's window is frmMain's default instance, on which DBControl shows the
        ' database state: a fresh one (a hidden one that a DBControl made is disposed).
        DefaultMain = Nothing
        Main = DefaultMain
        Dim Closing As MethodInfo = GetType(frmMain).GetMethod("frmMain_FormClosing", ALL)
        RemoveHandler Main.FormClosing, CType([Delegate].CreateDelegate(GetType(FormClosingEventHandler), Main, Closing), FormClosingEventHandler)
        Member(Of Timer)("tmrStartUp").Enabled = False
        If WithReader Then Sim = New ReaderSimProcess("s002", "")
        Environment.SetEnvironmentVariable("FTDI_SIM_PORT", If(WithReader, CStr(Sim.Port), "1"))
        Try
            DBMgr = New DBControl(CS)
            Assert.True(DBMgr.InsertZone(Zone) AndAlso DBMgr.InsertWorkGroup(WorkGroup) AndAlso DBMgr.InsertEmployee(Employee))
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    ' The program's My.Settings (its class is Friend to the program).
    Public Shared Function ProgramSettings() As ApplicationSettingsBase
        Return CType(GetType(frmMain).Assembly.GetType("GarmeNex.My.MySettings").GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
    End Function

    ''' <summary>
    ''' My.Forms.frmMain of this thread; setting Nothing disposes it.
    ''' </summary>
    Private Shared Property DefaultMain As frmMain
        Get
            Return CType(MyForms.GetType.GetProperty("frmMain").GetValue(MyForms), frmMain)
        End Get
        Set(value As frmMain)
            MyForms.GetType.GetProperty("frmMain").SetValue(MyForms, value)
        End Set
    End Property

    Private Shared Function MyForms() As Object
        Return GetType(frmMain).Assembly.GetType("GarmeNex.My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
    End Function

    ''' <summary>
    ''' Shows frmMain (its Load starts the program up; the start-up badge timer is stopped) and
    ''' waits for the reader to connect.
    ''' </summary>
    Public Sub Start()
        DialogTimer.Enabled = True
        Main.Show()
        If Sim IsNot Nothing Then WaitFor(Function() Reader IsNot Nothing AndAlso Reader.IsConnected, "the reader")
    End Sub

    ' The start-up badge login (J2) with this test's badge.
    Public Sub LogIn()
        Reply(Nothing, Badge)
        StartUpLogIn()
    End Sub

    ' Fires the program's start-up badge timer now and waits for its login to end.
    Public Sub StartUpLogIn()
        Dim StartUp As Timer = Member(Of Timer)("tmrStartUp")
        StartUp.Interval = 10
        StartUp.Enabled = True
        WaitFor(Function() Globals.CurrentState = Globals.AppState.IDLE, "the start-up login")
    End Sub

    ' Selects a work-group tab, as a click on it does.
    Public Sub ShowTab(Caption As String)
        Dim Tabs As TabControl = Member(Of TabControl)("tcMain")
        Tabs.SelectedTab = Tabs.TabPages.Cast(Of TabPage).First(Function(T) T.Text = Caption)
        Application.DoEvents()
    End Sub

    Public ReadOnly Property Reader As S002Controller
        Get
            Return Member(Of SystemManager)("SysMgr").S002Ctrl
        End Get
    End Property

    ' A tag UID of this test's own, 16 hex digits as the program shows tags.
    Public Function Uid(N As Integer) As String
        Return "E004" & Id.Substring(1) & N.ToString("X4")
    End Function

    ' A tool of this test's employee in its zone and work group; its ToolID is Id & Name.
    Public Function SeedTool(Name As String, Status As ToolRecord.ToolStatusEnum, Optional TagID As String = "", Optional Quantity As Integer = 1, Optional InZone As String = Nothing) As ToolRecord
        Dim TR As New ToolRecord(Id & Name, Name) With {.TagID = TagID, .ToolStatus = Status, .Quantity = Quantity,
            .CurrentZone = If(InZone, Zone), .CurrentWorkGroup = WorkGroup, .LastUser = Employee}
        Assert.True(DBMgr.InsertTool(TR))
        Return TR
    End Function

    ' Rows of a query on the program's database; arguments are @p0, @p1...
    Public Shared Function Query(Sql As String, ParamArray Args() As Object) As DataTable
        Using Conn As DbConnection = SqlServerStandIn.SqlServerStandInFactory.Instance.CreateConnection()
            Conn.ConnectionString = CS
            Conn.Open()
            Using Cmd As DbCommand = Conn.CreateCommand()
                Cmd.CommandText = Sql
                For i As Integer = 0 To Args.Length - 1
                    Dim P As DbParameter = Cmd.CreateParameter()
                    P.ParameterName = "p" & i
                    P.Value = Args(i)
                    Cmd.Parameters.Add(P)
                Next
                Dim T As New DataTable
                Using R As DbDataReader = Cmd.ExecuteReader()
                    T.Load(R)
                End Using
                Return T
            End Using
        End Using
    End Function

    Public Shared Function Count(Sql As String, ParamArray Args() As Object) As Integer
        Return Query(Sql, Args).Rows.Count
    End Function

    ' A control, component or field of frmMain by name.
    Public Function Member(Of T)(Name As String) As T
        Dim P As PropertyInfo = GetType(frmMain).GetProperty(Name, ALL)
        If P IsNot Nothing Then Return CType(P.GetValue(Main), T)
        Return CType(GetType(frmMain).GetField(Name, ALL).GetValue(Main), T)
    End Function

    ' Calls a private method of frmMain, such as a handler.
    Public Function Invoke(Name As String, ParamArray Args() As Object) As Object
        Return GetType(frmMain).GetMethod(Name, ALL).Invoke(Main, Args)
    End Function

    ' Clicks a menu item, or a button that must be enabled and visible.
    Public Sub Click(Name As String)
        Dim Item As Object = Member(Of Object)(Name)
        If TypeOf Item Is ToolStripItem Then
            CType(Item, ToolStripItem).PerformClick()
        Else
            Assert.True(CType(Item, Button).CanSelect, Name & " can't be clicked")
            CType(Item, Button).PerformClick()
        End If
        Application.DoEvents()
    End Sub

    ' The text of a control or status-strip item of frmMain.
    Public Property Text(Name As String) As String
        Get
            Return Member(Of Object)(Name).Text
        End Get
        Set(value As String)
            Member(Of Object)(Name).Text = value
        End Set
    End Property

    ' The next modal dialog that shows is handed to Act.
    Public Sub Answer(Act As Action(Of Form))
        Answers.Enqueue(Act)
    End Sub

    ''' <summary>
    ''' Answers the next modal dialog: types Text into its first text box and clicks its button
    ''' captioned Button, each when given.
    ''' </summary>
    Public Sub Reply(Button As String, Optional Text As String = Nothing)
        Answer(Sub(F)
                   If Text IsNot Nothing Then Find(Of TextBox)(F).First.Text = Text
                   If Button IsNot Nothing Then Find(Of Button)(F).First(Function(B) B.Text.Replace("&", "") = Button).PerformClick()
               End Sub)
    End Sub

    Public Shared Function Find(Of T As Control)(Parent As Control) As IEnumerable(Of T)
        Return Parent.Controls.OfType(Of T).Concat(Parent.Controls.Cast(Of Control).SelectMany(Function(C) Find(Of T)(C)))
    End Function

    ''' <summary>
    ''' Hands the topmost modal dialog to the next answer. A dialog that no answer waits for is
    ''' closed after 2 s, an answered one still open after 10 s is closed; either fails the test.
    ''' </summary>
    Private Sub DialogTimer_Tick(sender As Object, e As EventArgs) Handles DialogTimer.Tick
        Dim Modals As List(Of Form) = Application.OpenForms.Cast(Of Form).Where(Function(O) O.Visible AndAlso O.Modal).ToList
        For Each Gone As IntPtr In Answered.Keys.Except(Modals.Select(Function(O) O.Handle)).ToList
            Answered.Remove(Gone)
        Next
        Dim F As Form = Modals.LastOrDefault
        If F Is Nothing Then
            Unanswered = Date.MaxValue
            Return
        End If
        ' Message boxes draw their text themselves.
        Dim Message As FieldInfo = F.GetType.GetField("msgbox_text", ALL)
        Dim Said As String = F.Text & ": " & If(Message IsNot Nothing, CStr(Message.GetValue(F)), String.Join(" ", Find(Of Label)(F).Select(Function(L) L.Text)))
        If Answered.ContainsKey(F.Handle) Then
            If Now > Answered(F.Handle).AddSeconds(10) Then Close(F, "Still open: " & Said)
        ElseIf Answers.Count > 0 Then
            Answered(F.Handle) = Now
            Dialogs.Add(Said)
            ' From a timer of its own: a timer does not tick while its Tick runs, and the answer
            ' may open the next dialog. A modal loop sees its dialog closed only after a message,
            ' which timers are not: a posted no-op is one.
            Dim Act As Action(Of Form) = Answers.Dequeue()
            Dim Once As New Timer With {.Interval = 1, .Enabled = True}
            AddHandler Once.Tick, Sub()
                                      Once.Dispose()
                                      Act(F)
                                      Main.BeginInvoke(New MethodInvoker(Sub() Return))
                                  End Sub
        ElseIf Unanswered = Date.MaxValue Then
            Unanswered = Now.AddSeconds(2)
        ElseIf Now > Unanswered Then
            Close(F, "Unanswered: " & Said)
        End If
    End Sub

    Private Sub Close(F As Form, Why As String)
        If Unexpected Is Nothing Then Unexpected = Why
        Answered(F.Handle) = Now
        F.Close()
        Main.BeginInvoke(New MethodInvoker(Sub() Return))
    End Sub

    ' Pumps the message loop until Condition holds (at most 10 s).
    Public Sub WaitFor(Condition As Func(Of Boolean), Optional What As String = "the condition")
        Dim Until As Date = Now.AddSeconds(10)
        Do Until Condition()
            Assert.True(Unexpected Is Nothing, Unexpected)
            Assert.True(Now < Until, "Timed out waiting for " & What & "; dialogs: " & String.Join(" | ", Dialogs))
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Public Sub Pump(Milliseconds As Integer)
        Dim Until As Date = Now.AddMilliseconds(Milliseconds)
        WaitFor(Function() Now >= Until)
    End Sub

    ' A tag enters ReaderSim's field and stays there.
    Public Sub Bring(TagUid As String)
        Sim.Send("ADD " & TagUid)
    End Sub

    ' Holds a tag to the reader: it stays in the field until the program has read it.
    Public Sub Present(TagUid As String)
        Bring(TagUid)
        WaitFor(Function() Text("lblTagID") = TagUid, "a read of tag " & TagUid)
        Sim.Send("DEL " & TagUid)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If Main.Visible Then
                Reader?.Shutdown()
                Application.DoEvents()
                DialogTimer.Enabled = False
                For Each F As Form In Application.OpenForms.Cast(Of Form).Where(Function(O) O.Visible AndAlso O IsNot Main).ToList
                    F.Close()
                Next
                Main.Close()
                Application.DoEvents()
            End If
            DefaultMain = Nothing
        Finally
            Sim?.Dispose()
            Environment.SetEnvironmentVariable("FTDI_SIM_PORT", Nothing)
            For Each Sql As String In {"Tools WHERE ToolID LIKE @p0 OR CurrentZone LIKE @p0 OR CurrentEmployeeName LIKE @p0",
                                       "ActivityLog WHERE Zone LIKE @p0 OR FirstName LIKE @p0 OR ToolID LIKE @p0",
                                       "UserActivity WHERE UserName LIKE @p0 OR Zone LIKE @p0", "PhotoInfo WHERE ToolID LIKE @p0",
                                       "Employees WHERE FirstName LIKE @p0", "Zones WHERE Zone LIKE @p0",
                                       "WorkGroups WHERE WorkGroup LIKE @p0", "Remarks WHERE RemarkText LIKE @p0"}
                Query("DELETE FROM " & Sql, Id & "%")
            Next
            ProgramSettings.Reset()
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try
        Assert.True(Unexpected Is Nothing, Unexpected)
    End Sub

End Class
