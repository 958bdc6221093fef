Imports System.Configuration
Imports System.Drawing
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Windows.Forms
Imports GarmeNex
Imports Xunit

''' <summary>
''' The machine-vision badge (J2, OCR) and Image Item(s) (J32) through frmMain as the program runs
''' it (ProgramHarness), against stubs/NewtonService started by the test.
''' </summary>
Public Class NewtonServiceTests
    Implements IClassFixture(Of ProgramDatabase)

    Private ReadOnly Db As ProgramDatabase

    Public Sub New(Db As ProgramDatabase)
        Me.Db = Db
    End Sub

    ''' <summary>
    ''' NewtonService on a free port, in a folder of its own; it sees tools A and A + 1, an object
    ''' it cannot identify, and the badge when one is presented. Dispose ends it by its id.
    ''' </summary>
    Private Class VisionCart
        Implements IDisposable

        Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath, "NV" & Guid.NewGuid.ToString("N"))
        Public ReadOnly A As Integer = New Random().Next(1000000, 99999999)
        Public ReadOnly Url As String
        Private ReadOnly Service As Process
        ''' <summary>
        ''' Mono's web-service client hands ConfigurationManager to System.Web's configuration,
        ''' which in this test host reads the host's own config instead of the tests' (losing the
        ''' SQLServerProvider key); Dispose puts the tests' back.
        ''' </summary>
        Private ReadOnly Config As Object = GetType(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)

        Public Sub New()
            Directory.CreateDirectory(Path.Combine(Dir, "photos"))
            For Each Name As String In {"a", "b", "c", "badge"}
                Using Bmp As New Bitmap(40, 30)
                    Bmp.Save(Path.Combine(Dir, Name & ".png"), Imaging.ImageFormat.Png)
                End Using
            Next
            View(Nothing)
            Dim Free As New TcpListener(IPAddress.Loopback, 0)
            Free.Start()
            Dim Port As Integer = CType(Free.LocalEndpoint, IPEndPoint).Port
            Free.Stop()
            Url = "http://127.0.0.1:" & Port & "/FENROZACartService.asmx"
            Service = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}""",
                Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NewtonService.exe"), Port, Path.Combine(Dir, "view.txt"))) With
                {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
            Assert.StartsWith("NewtonService listening", Service.StandardOutput.ReadLine())
        End Sub

        Public Sub View(Badge As EmployeeRecord)
            Dim T As String = vbTab
            File.WriteAllText(Path.Combine(Dir, "view.txt"), "tool" & T & A & T & "a.png" & vbLf & "tool" & T & A + 1 & T & "b.png" & vbLf &
                "tool" & T & "-1" & T & "c.png" & vbLf &
                If(Badge Is Nothing, "", "badge" & T & Badge.EmployeeId & T & Badge.FirstName & T & Badge.LastName & T & "badge.png" & vbLf))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Service.Kill()
            GetType(ConfigurationManager).GetMethod("ChangeConfigurationSystem", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {Config})
            ProgramHarness.Query("DELETE FROM PhotoInfo WHERE ToolID IN (@p0, @p1)", "MV_" & A, "MV_" & A + 1)
            Directory.Delete(Dir, True)
        End Sub
    End Class

    Private Shared Function Harness(Db As ProgramDatabase, Cart As VisionCart) As ProgramHarness
        Return New ProgramHarness(Db, "EmployeeIDType", "OCR", "NMVURL", Cart.Url, "UseMachineVision", True,
                                  "PhotoStorageLocation", Path.Combine(Cart.Dir, "photos") & "\")
    End Function

    ''' <summary>
    ''' The start-up badge login (J2), the program's start-up timer fired now.
    ''' </summary>
    Private Shared Sub LogIn(P As ProgramHarness)
        Dim StartUp As Timer = P.Member(Of Timer)("tmrStartUp")
        StartUp.Interval = 10
        StartUp.Enabled = True
        P.WaitFor(Function() Globals.CurrentState = Globals.AppState.IDLE, "the start-up login")
    End Sub

    Private Shared Function Rows(P As ProgramHarness) As IEnumerable(Of ListViewItem)
        Return P.Member(Of ListView)("lvCheckInOut").Items.Cast(Of ListViewItem)
    End Function

    <Fact>
    Public Sub OcrBadge_LoginWaitsUntilABadgeIsPresented()
        Using Cart As New VisionCart, P As ProgramHarness = Harness(Db, Cart)
            P.Start()
            Dim Presenter As New Threading.Thread(Sub()
                                                      Threading.Thread.Sleep(1500)
                                                      Cart.View(P.Employee)
                                                  End Sub)
            Presenter.Start()
            LogIn(P)
            Assert.Equal(P.Employee.EmployeeId, Globals.CurrentUsers.Single.EmployeeId)
            Assert.Equal(P.Id & " Tester", Globals.CurrentUsers.Single.FullName)
            Assert.NotNull(P.Member(Of PictureBox)("picUserPhoto").Image)
            Assert.True(P.Member(Of Button)("btnCheckInTools").Enabled)
            Assert.Empty(P.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub ImageItems_ChecksInAndOutTheToolsInView()
        Using Cart As New VisionCart, P As ProgramHarness = Harness(Db, Cart)
            Dim Service As New Newton.FENROZACartService With {.Url = Cart.Url}
            Dim A As String = "MV_" & Cart.A, B As String = "MV_" & Cart.A + 1
            Cart.View(P.Employee)
            P.Start()
            LogIn(P)

            ' Check In: the badge in view names the worker; the identified tools come in as MV_ rows.
            P.Click("btnCheckInTools")
            Assert.Equal(P.Employee.EmployeeId, Globals.CurrentUserCheckingInOut.EmployeeId)
            P.Click("btnImageItem")
            Assert.Equal({A, B}, Rows(P).Select(Function(R) R.Text).OrderBy(Function(T) T))
            Assert.True(File.Exists(Path.Combine(Cart.Dir, "photos", A & "_1.jpg")))
            P.Click("btnSaveAll")
            Assert.Equal(ToolRecord.ToolStatusEnum.CheckedIn, DBMgr.LookupToolByToolID(A).ToolStatus)
            ' The service was told: nothing in view is left to check in.
            Assert.Null(Service.checkInItems(P.Employee.EmployeeId))

            ' Check Out: the checked-in tools turn green, the unidentified object is reported.
            P.Click("btnCheckOutTools")
            P.Reply("OK")
            P.Click("btnImageItem")
            Assert.Equal(Color.LightGreen, Rows(P).Single(Function(R) R.Text = A).BackColor)
            Assert.Equal(Color.LightGreen, Rows(P).Single(Function(R) R.Text = B).BackColor)
            Assert.Contains("This tool (-1) can't be found in the database", P.Dialogs.Single)
            P.Click("btnSaveAll")
            Assert.Equal(ToolRecord.ToolStatusEnum.CheckedOut, DBMgr.LookupToolByToolID(B).ToolStatus)
            Assert.Equal(-1, Service.checkOutItems(P.Employee.EmployeeId, 0, 0).Single.toolID)
        End Using
    End Sub

End Class
