' Starts the main form: it upgrades the saved user settings once, creates the database and system
' managers, and shows a splash form on a background worker while StartUpSystem configures the
' rest. StartUpSystem sets up logging and the clock, then picks the RFID reader type from
' settings. It builds either an L400 controller with one mux pattern per antenna or an S002
' controller over an FTDI USB connection, and gives that controller to SysMgr. It then rebuilds
' the workgroup tabs and loads zones, remarks and tool descriptions from DBMgr. Changing tabs sets
' CurrentWorkGroup and reloads records, and CreateActivityRecord stamps a tag read with the cart,
' workgroup, zone and time.
Imports RenleTro.RFID.DalmeLix.L400
Imports RenleTro.RFID.DalmeLix.S002
Imports RenleTro.FTDI.FTDI
Imports RenleTro.FTDI
Imports RenleTro.Communications
Imports RenleTro.Logger

Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' SysMgr must exist before StartUpSystem, because that method sets the reader type and
    ''' controllers on it. Any exception shows a message box and leaves the form only partly
    ''' initialized.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            System.Windows.Forms.Application.EnableVisualStyles()

            ' Check if the user settings was correctly generated and not a new version
            ' If not fix it.
            Try
                ' Upgrade copies values saved by the previous application version; setting and
                ' saving the flag keeps this from running again on later starts.
                If My.Settings.SettingsUpgraded = False Then
                    My.Settings.Upgrade()
                    My.Settings.SettingsUpgraded = True
                    My.Settings.Save()

                End If
            Catch ex As Exception
                ' A failed upgrade is ignored, so startup goes on with the current settings.
                Application.DoEvents()
            End Try

            ' An existing DBMgr is kept, so only the first load builds one from the connection
            ' string.
            If DBMgr Is Nothing Then
                DBMgr = New DBControl(My.Settings.SQLConnectionString)
            End If

            btnCheckInTools.Enabled = False
            btnCheckOutTools.Enabled = False

            SysMgr = New SystemManager
            ' The splash runs on a worker thread at the same time as StartUpSystem runs on the UI
            ' thread.
            bwSplashy.RunWorkerAsync()
            StartUpSystem()

            ' The tag handler is attached only after StartUpSystem has started the reader.
            AddHandler SysMgr.TagRead, AddressOf sysmgr_HandleTagRead

            ' initialize the video capture device
            If My.Settings.UseCamera Then
                ' The camera is created only when UseCamera is set, and its preview goes into
                ' picTool.
                VideoCam = New WebCam()
                VideoCam.InitializeWebCam(picTool)
                VideoCam.Start()
            End If

            If File.Exists(My.Settings.CompanyLogoPath) Then
                picLogo.ImageLocation = My.Settings.CompanyLogoPath
            End If

            Me.WindowState = FormWindowState.Maximized

        Catch exE As Exception
            MsgBox(NapexCommon.Utilities.getFullErrorMessage(exE))
        Finally


        End Try


    End Sub

    ''' <summary>
    ''' Configures logging, the clock, the RFID reader and the lookup data; failures show one
    ''' message box and stop the remaining steps.
    ''' </summary>
    Private Sub StartUpSystem()
        Try
            Dim strComPort As String
            Dim ports() As String
            Dim L400Patterns() As MuxPattern

            ' Clearing first keeps repeated calls from stacking several file loggers.
            AppLogger.Clear()
            AppLogger.Add(New FileLogger(LogLevel.LogError))
            CartID = My.Settings.CartID
            CurrentZone = My.Settings.LastZone
            CurrentWorkGroup = My.Settings.LastWorkGroup
            tsslMessage.Text = "Version:  " & My.Application.Info.Version.ToString


            lblCartIdValue.Text = CartID
            lblZoneValue.Text = CurrentZone

            UpdateDateAndTime()
            ' A 500 ms tick keeps the seconds display from skipping a second.
            tmrClockUpdate.Interval = 500
            tmrClockUpdate.Enabled = True

            ' Any value other than "L400", including an empty or missing one, selects the S002
            ' reader.
            Select Case My.Settings.ReaderType
                Case "S002"
                    SysMgr.Reader_Type = SystemManager.ReaderType.S002

                Case "L400"
                    SysMgr.Reader_Type = SystemManager.ReaderType.L400

                Case Else
                    SysMgr.Reader_Type = SystemManager.ReaderType.S002

            End Select


            ' Existing controllers are shut down first, so a second call does not leave two
            ' readers running.
            If mL400Ctrl IsNot Nothing Then
                mL400Ctrl.Shutdown()
                mL400Ctrl = Nothing
            End If

            If mS002Ctrl IsNot Nothing Then
                mS002Ctrl.Shutdown()
                mS002Ctrl = Nothing
            End If

            Select Case SysMgr.Reader_Type
                Case SystemManager.ReaderType.L400

                    mL400Ctrl = New L400Controller

                    ReDim L400Patterns(0 To My.Settings.L400Antennas - 1)
                    For iAntenna As Int32 = 0 To My.Settings.L400Antennas - 1
                        L400Patterns(iAntenna) = New MuxPattern
                        L400Patterns(iAntenna).RFTagType = TagType.ISO6B
                        ' Each pattern emits and receives on one antenna bit; for example, antenna
                        ' index 2 gives mask 1 << 2 = 4.
                        L400Patterns(iAntenna).EmitChannelMask = 1 << iAntenna
                        L400Patterns(iAntenna).RcvChannelMask = 1 << iAntenna
                        L400Patterns(iAntenna).PhaseShiftMask = 0
                        ' Only index 1 uses Antenna2Power; index 0 and any index above 1 use
                        ' Antenna1Power.
                        If iAntenna = 1 Then
                            L400Patterns(iAntenna).OutPutPower_mW = My.Settings.Antenna2Power
                        Else
                            L400Patterns(iAntenna).OutPutPower_mW = My.Settings.Antenna1Power
                        End If

                        ' Each pattern's read cycle is bounded by 200 ms and 5 rounds.
                        L400Patterns(iAntenna).MaxTime_ms = 200
                        L400Patterns(iAntenna).MaxRounds = 5
                    Next

                    mL400Ctrl = New L400Controller(My.Settings.L400IPAddress, L400Patterns)
                    mL400Ctrl.UseUSB = My.Settings.L400UseUSB
                    AddHandler mL400Ctrl.StatusChange, AddressOf mL400Ctrl_StatusChange
                    mL400Ctrl.Start()
                    SysMgr.L400Ctrl = mL400Ctrl

                Case SystemManager.ReaderType.S002

                    mS002Ctrl = New S002Controller
                    strComPort = ""
                    If mS002Ctrl.S002Comm.IsConnected Then
                        mS002Ctrl.S002Comm.Disconnect()
                    End If
                    ports = System.IO.Ports.SerialPort.GetPortNames()
                    Array.Sort(ports, New RenleTro.Communications.PortSorter())

                    Dim devices As List(Of FTDI.DeviceInfo) = Nothing
                    Dim stat As FTDI.StatusCode

                    ' Any device whose ID matches supplies its serial number as the port name; if
                    ' several match, the last one is used.
                    If FTDIUSBPort.GetDeviceList(devices, stat) Then
                        For Each dev As FTDI.DeviceInfo In devices
                            If dev.ID = &H403A628 Then
                                strComPort = dev.SerialNumber
                            End If
                        Next
                    End If

                    ' The link uses the reader's default baud rate with 8 data bits, no parity and
                    ' one stop bit.
                    Dim UsbConnection As New FTDIUSBConnection(strComPort, S002Comm.DEFAULT_BAUD_RATE, Data_Bits.Bits8, Parity.ParityNone, Stop_Bits.OneStop)
                    mS002Ctrl = New S002Controller(UsbConnection)

                    mS002Ctrl.S002Comm.Connect(UsbConnection)

                    ' Events, Start and the SysMgr hand-off happen only after a successful
                    ' connect; otherwise SysMgr.S002Ctrl stays unset and the status bar shows the
                    ' last comm message.
                    If mS002Ctrl.S002Comm.IsConnected Then
                        AddHandler mS002Ctrl.StatusChange, AddressOf mS002Ctrl_StatusChange
                        mS002Ctrl.Start()
                        SysMgr.S002Ctrl = mS002Ctrl
                        UpdateS002State(S002Controller.ReaderTask.Idle)
                        tsslMessage.Text = String.Format("Reader Opened: {0}", strComPort)

                    Else
                        tsslMessage.Text = String.Format("Open Reader Error - {0}", mS002Ctrl.S002Comm.LastStatusMessage)
                    End If
                    If File.Exists(My.Settings.CompanyLogoPath) Then
                        picLogo.ImageLocation = My.Settings.CompanyLogoPath
                    End If

                Case Else
                    Throw New Exception("Reader Type is unknown")

            End Select

            SetWorkGroups()

            ' On failure the user is warned, but the zone check below still runs over whatever
            ' AllZones holds.
            If Not DBMgr.GetZones(AllZones) Then
                MsgBox("Unable to get zones")
            End If

            ' The saved zone is kept only if it appears in the loaded zone list; otherwise it and
            ' its label are cleared.
            Dim bFound As Boolean = False
            For Each zp As String In AllZones
                If CurrentZone = zp Then
                    bFound = True
                End If

            Next

            If bFound = False Then
                CurrentZone = ""
                lblZoneValue.Text = ""
            End If

            AllRemarks = DBMgr.GetAllRemarks

            ' We select the last tab
            ' *******************************************************
            tcMain.SelectedTab = tcMain.TabPages.Item(tcMain.TabCount - 1)

            ' Get the message timeout value
            MessageTimeOut = My.Settings.MessageTimeOutSeconds
            ' Both timeouts are stored in seconds and converted to milliseconds, so 5 seconds
            ' becomes 5000. A value of 0 makes the Timer reject the interval, and the outer
            ' handler catches that error.
            PhotoTimeOut = My.Settings.PhotoTimeOutSeconds
            tmrCamera.Interval = PhotoTimeOut * 1000
            tmrLastID.Interval = MessageTimeOut * 1000

            ' The tool descriptions become the autocomplete list for txtDescription.
            ToolTypes = DBMgr.GetAllToolDescriptions
            txtDescription.AutoCompleteCustomSource = ToolTypes

            If File.Exists(My.Settings.CompanyLogoPath) Then
                picLogo.ImageLocation = My.Settings.CompanyLogoPath
            End If

            NukeAllToolsToolStripMenuItem.Visible = False

        Catch exE As Exception
            MsgBox(NapexCommon.Utilities.getFullErrorMessage(exE))
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the tabs as one per workgroup plus a trailing "All Work Groups" tab. If the fetch
    ''' fails, the warning is shown but the tabs are still built from AllWorkGroups.
    ''' </summary>
    Private Sub SetWorkGroups()
        Try
            ' Fill the workgroup tabs
            If Not DBMgr.GetWorkGroups(AllWorkGroups) Then
                MsgBox("Unable to retrieve Workgroups")
            End If

            ' Clear the TabPages collection
            tcMain.TabPages.Clear()

            For Each strWorkGroup As String In AllWorkGroups
                tcMain.TabPages.Add(strWorkGroup)
            Next
            tcMain.TabPages.Add("All Work Groups")

        Catch ex As Exception
            MsgBox("Error setting up workgroups:  " & NapexCommon.Utilities.getFullErrorMessage(ex))
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the tag has no tool record; in that case the reader is disabled and
    ''' focus moves to the description box for data entry. It also returns Nothing when an exception
    ''' occurs, so callers must check for Nothing.
    ''' </summary>
    Private Function CreateActivityRecord(ByVal TID As String) As ActivityRecord
        Dim ar As New ActivityRecord(TID)

        Try
            If ar.ToolRec Is Nothing Then
                ' Disable radio readers so dialogs can be completed without interference
                SysMgr.DisableRFIDReader()
                txtDescription.Focus()
                Exit Function
            End If

            ' The cart ID is read again from settings, not from the CartID field.
            ar.CartId = My.Settings.CartID
            ar.WorkGroup = CurrentWorkGroup
            ar.Zone = CurrentZone
            ar.Timestamp = Now()
            ar.ToolId = ar.ToolRec.ToolId
            ar.TagID = TID
            ar.ToolRec.PhotoFilePaths = DBMgr.GetPhotosForTool(ar.ToolId)

            Return ar


        Catch ex As Exception

            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The splash form is created, shown, closed and disposed on the worker thread, and any error
    ''' is ignored.
    ''' </summary>
    Private Sub bwSplashy_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwSplashy.DoWork
        Try

            Dim newLoad As New frmSplashTrans
            newLoad.Show()
            newLoad.Close()
            newLoad.Dispose()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub tmrClockUpdate_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrClockUpdate.Tick
        ' Update the clock on the form
        UpdateDateAndTime()
    End Sub

    ''' <summary>
    ''' Shows an abbreviated month, two-digit day and four-digit year, plus 12-hour time with
    ''' seconds and AM/PM; formatting errors are ignored.
    ''' </summary>
    Private Sub UpdateDateAndTime()

        Try
            Dim dteTemp As Date = Date.Now
            lblDate.Text = dteTemp.ToString("MMM dd, yyyy")
            lblTime.Text = dteTemp.ToString("h:mm:ss tt")

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Turns the reader back on after CreateActivityRecord has disabled it for an unknown tag.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        SysMgr.EnableRFIDReader()
    End Sub

    Private Sub tcMain_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcMain.SelectedIndexChanged
        Try
            ' Clearing the tab collection can leave no selected tab, so the null check skips that
            ' case. Otherwise the tab text, including "All Work Groups", becomes CurrentWorkGroup.
            If tcMain.SelectedTab Is Nothing = False Then
                CurrentWorkGroup = tcMain.SelectedTab.Text
                LoadWorkGroupRecords(tcMain.SelectedTab.Text)
            End If


        Catch ex As Exception
            MsgBox(NapexCommon.Utilities.getFullErrorMessage(ex))

        End Try


    End Sub
End Class
