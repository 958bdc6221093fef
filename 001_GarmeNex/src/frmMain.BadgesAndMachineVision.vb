' Badge sign-in and machine-vision check-in and check-out for the main form. ScanBadge picks a
' reader by setting: a barcode dialog, an RFID wait dialog, or polling a web service for a badge
' image. It stores the reader's result in Globals.CurrentUserCheckingInOut, which the check-in and
' check-out handlers later read for the employee ID. ScanBadge is first run from a one-shot
' startup timer, and a failed or nameless scan leaves the application read-only.
' btnImageItem_Click sends the current user's ID to the vision service, then saves photos for the
' returned tools or checks them out, depending on CurrentState.
Imports RenleTro
Imports RenleTro.RFID
Imports RenleTro.Logger

Imports System.Data.SqlClient
Imports System.Threading

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the badge's employee record, or Nothing when no badge is read or an exception is
    ''' caught. With AppUser True, a named badge is also signed in. OverRideSettings replaces the
    ''' configured reader type, so the method can call itself with "BARCODE" as a manual fallback.
    ''' </summary>
    Private Function ScanBadge(ByVal AppUser As Boolean, Optional ByVal OverRideSettings As String = "") As EmployeeRecord

        ' Upper-casing makes the setting match the Select Case labels regardless of case, so
        ' "rfid" selects the "RFID" branch.
        Dim BadgeType As String = My.Settings.EmployeeIDType.ToUpper
        Dim NewBadge As EmployeeRecord = Nothing
        If OverRideSettings <> "" Then BadgeType = OverRideSettings.ToUpper

        Try

            ' An empty employee table triggers first-run setup, which seeds one known login so
            ' that someone can get in.
            Dim BadgeCount As Integer = Globals.DBMgr.GetEmployeeCount()

            If BadgeCount = 0 Then
                Dim FirstUser As EmployeeRecord
                FirstUser = New EmployeeRecord(GenerateMD5Hash("123456789"), "User", "First", "123456789")
                Globals.DBMgr.InsertEmployee(FirstUser)
                MsgBox("There are no users currently set up in the database.  If this is your first time log-in, then enter '123456789' (without apostrophes) in the next login box", MsgBoxStyle.OkOnly, "First Time Login")

                ' The nested barcode prompt signs the seeded user in when AppUser is True, but
                ' this call still returns Nothing whatever that prompt produces.
                ScanBadge(True, "BARCODE")
                Return Nothing
            End If

            ' Cleared before reading so that the RFID and OCR branches can tell that a new badge
            ' arrived: both wait for this global to become non-Nothing.
            Globals.CurrentUserCheckingInOut = Nothing

            Select Case BadgeType

                Case "BARCODE"
                    Try
                        ' The barcode form is created once and kept in Globals, so later scans
                        ' reuse the same instance.
                        If Globals.ReadBadge Is Nothing Then
                            Globals.ReadBadge = frmReadBadge
                        End If

                        If AppUser Then
                            Globals.ReadBadge.SetLabelText("Enter or scan a badge number to continue.  " & vbNewLine & "If you don't enter a badge number, the program will Open in a Read-Only mode")
                        Else
                            Globals.ReadBadge.SetLabelText("Enter or Scan a badge number to Continue")
                        End If

                        Globals.ReadBadge.ShowDialog()
                        ' The dialog is modal, so EmpRec is read only after the user closes it,
                        ' and it reflects whatever was entered or scanned.
                        NewBadge = Globals.ReadBadge.EmpRec

                    Catch ex As Exception
                        MsgBox(MellelioCommon.Utilities.getFullErrorMessage(ex))

                    End Try

                Case "RFID"
                    Try
                        ' Unlike the barcode form, this wait form is created per scan and disposed
                        ' in the Finally below.
                        If WaitForBadge Is Nothing Then
                            WaitForBadge = New frmWaitForBadgeTag
                        End If

                        ' The reader is switched on before the modal wait. The result comes from
                        ' whatever sets Globals.CurrentUserCheckingInOut while the dialog is open.
                        SysMgr.EnableRFIDReader()

                        ' Centers the dialog horizontally and places its top at half the form
                        ' height minus the dialog height plus 50: with Width 1000, Height 800 and
                        ' a 300x200 dialog, Left = 500 - 150 = 350 and Top = 400 + 250 - 400 =
                        ' 250.
                        WaitForBadge.Left = (Me.Width / 2) - (WaitForBadge.Width / 2)
                        WaitForBadge.Top = CInt(Me.Height / 2) + (WaitForBadge.Height + 50) - (WaitForBadge.Height * 2)
                        WaitForBadge.ShowDialog()
                        NewBadge = Globals.CurrentUserCheckingInOut
                    Catch ex As Exception
                        MsgBox(MellelioCommon.Utilities.getFullErrorMessage(ex))

                    Finally
                        If WaitForBadge IsNot Nothing Then
                            WaitForBadge.Close()
                            WaitForBadge = Nothing

                        End If
                    End Try

                Case "OCR"
                    Dim ImageBadge As Newton.IDBadge = Nothing


                    Try

                        If WaitForBadge Is Nothing Then
                            WaitForBadge = New frmWaitForBadgeTag
                        End If

                        WaitForBadge.Left = (Me.Width / 2) - (WaitForBadge.Width / 2)
                        WaitForBadge.Top = CInt(Me.Height / 2) + (WaitForBadge.Height + 50) - (WaitForBadge.Height * 2)

                        WaitForBadge.StartPosition = FormStartPosition.CenterScreen

                        ' A new service proxy is built from the settings on each call, with the
                        ' URL and network credentials taken from My.Settings.
                        Dim NewtonWS As New Newton.FENROZACartService
                        NewtonWS.Url = My.Settings.NMVURL
                        NewtonWS.Credentials = New Net.NetworkCredential(My.Settings.NMVUID, My.Settings.NMVPW)

                        ' Start time for the 30-second polling limit.
                        Dim PollStart As DateTime = Microsoft.VisualBasic.Now

                        ' Show is non-modal so that the loop below can keep polling, and DoEvents
                        ' lets the wait form paint before the first blocking web call.
                        WaitForBadge.Show()
                        System.Windows.Forms.Application.DoEvents()
                        ' Polls with no pause between calls, and stops once a record is placed in
                        ' the global or after the timeout. Each getBadgeInfo call blocks the UI
                        ' thread until it returns.
                        Do Until Globals.CurrentUserCheckingInOut IsNot Nothing
                            ImageBadge = NewtonWS.getBadgeInfo()
                            If ImageBadge IsNot Nothing Then
                                If Globals.CurrentUserCheckingInOut Is Nothing Then
                                    ' A record is created only on the first non-Nothing reply, and
                                    ' every field is overwritten from the badge data.
                                    Globals.CurrentUserCheckingInOut = New EmployeeRecord
                                End If
                                Globals.CurrentUserCheckingInOut.FirstName = ImageBadge.firstName
                                Globals.CurrentUserCheckingInOut.LastName = ImageBadge.lastName
                                Globals.CurrentUserCheckingInOut.BadgePhotoBytes = ImageBadge.image
                                Globals.CurrentUserCheckingInOut.TagID = ImageBadge.userIDHash
                                Globals.CurrentUserCheckingInOut.EmployeeId = ImageBadge.userIDHash

                                ' A reply with both names empty offers manual entry. The nested
                                ' barcode call first clears the global, so if that entry yields
                                ' nothing the global stays Nothing and polling resumes. If the
                                ' user declines, the nameless record ends the loop.
                                If Globals.CurrentUserCheckingInOut.FirstName = "" And Globals.CurrentUserCheckingInOut.LastName = "" Then
                                    If MsgBox("User information was not returned.  No first or last name.  Would you like to enter information manually?", MsgBoxStyle.YesNo, "No name returned") = MsgBoxResult.Yes Then
                                        NewBadge = ScanBadge(AppUser, "BARCODE")
                                        If NewBadge IsNot Nothing Then Globals.CurrentUserCheckingInOut = NewBadge
                                    End If

                                End If
                                ' Shows the badge photo on the main form before the wait form
                                ' closes.
                                If Globals.CurrentUserCheckingInOut IsNot Nothing Then picUserPhoto.Image = Globals.CurrentUserCheckingInOut.BadgePhotoImage
                                WaitForBadge.Close()

                            End If

                            ' Checked only after each poll returns, so one slow service call can
                            ' stretch the wait past 30 seconds.
                            If PollStart.AddSeconds(30) < Microsoft.VisualBasic.Now Then
                                WaitForBadge.Close()
                                Exit Do
                            End If
                        Loop

                    Catch wsle As System.Net.HttpListenerException
                        MsgBox("Listener Exception:  " & wsle.Message)
                    Catch ex As Web.Services.Protocols.SoapException
                        MsgBox("SOAP Exception:  " & ex.Message)
                    Catch ex As System.Net.Sockets.SocketException
                        MsgBox("Socket Exception:  " & ex.Message)
                    Catch ex As System.Net.WebException
                        MsgBox("Web Exception:  " & ex.Message)
                    Catch ex As Exception
                        MsgBox("There was an error calling the Newton Web Service.  If this station is not equipped with Newton Machine Vision, then select a different personnel identification method from the settings screen:  " & MellelioCommon.Utilities.getFullErrorMessage(ex))
                    Finally
                        ' Runs on both success and failure, so the wait form never outlives this
                        ' scan.
                        If WaitForBadge IsNot Nothing Then
                            WaitForBadge.Close()
                            WaitForBadge = Nothing
                        End If
                    End Try

                    'If we get to here ...
                    If Globals.CurrentUserCheckingInOut Is Nothing Then Globals.CurrentUserCheckingInOut = New EmployeeRecord
                    ' The global was made non-Nothing just above, so this test cannot throw. An
                    ' empty EmployeeId, from a timeout or a failed call, leads to a manual barcode
                    ' offer.
                    If Globals.CurrentUserCheckingInOut.EmployeeId = "" Then
                        If MsgBox("Could not read the employee ID.  Would you like to enter it manually?", MsgBoxStyle.YesNo, "Manual Entry?") = MsgBoxResult.Yes Then
                            NewBadge = ScanBadge(AppUser, "BARCODE")
                        End If

                    Else
                        ' The OCR result becomes the return value even when the names are blank;
                        ' such a record is treated as no sign-in below.
                        NewBadge = Globals.CurrentUserCheckingInOut


                    End If

                Case Else
                    MsgBox("Can't determine how you would like to sign in.  Please go to settings and select either barcode, RFID, or OCR for card reader type")
            End Select

            ' Applies to every reader type: no record, or one with both names empty, puts the
            ' application in read-only mode.
            If NewBadge Is Nothing Then
                Globals.IsReadOnly = True
            ElseIf NewBadge.FirstName = "" And NewBadge.LastName = "" Then
                Globals.IsReadOnly = True
            End If

            ' Only an application sign-in changes session state. Other callers get the record back
            ' without it being added to CurrentUsers or logged.
            If AppUser Then


                ' A badge with no name signs nobody in, as no badge does.
                If NewBadge Is Nothing OrElse (NewBadge.FirstName = "" And NewBadge.LastName = "") Then

                    Globals.IsReadOnly = True

                Else

                    If Globals.CurrentUsers Is Nothing Then Globals.CurrentUsers = New List(Of EmployeeRecord)
                    ' Each successful sign-in is appended, so the same badge scanned twice appears
                    ' twice, and each sign-in is written to the database with the "I" code.
                    Globals.CurrentUsers.Add(NewBadge)
                    Globals.DBMgr.InsertUserLogin(NewBadge, "I")

                    Globals.IsReadOnly = False

                    If Globals.IsReadOnly Then
                        btnCheckInTools.Enabled = False
                        btnCheckOutTools.Enabled = False
                        btnCheckInTools.Text = "Read-Only"
                        btnCheckOutTools.Text = "Read-Only"
                    Else
                        btnCheckInTools.Enabled = True
                        btnCheckOutTools.Enabled = True
                        btnCheckInTools.Text = "Check &In"
                        btnCheckOutTools.Text = "Check &Out"

                    End If
                End If

            End If

            ' When the Catch runs, execution falls through the end of the function, so the caller
            ' receives Nothing.
            Return NewBadge

        Catch ex As Exception
            MsgBox(MellelioCommon.Utilities.getFullErrorMessage(ex))

        End Try

    End Function

    ''' <summary>
    ''' One-shot startup sign-in. The timer is disabled before ScanBadge because the badge dialogs
    ''' pump messages, which could let further ticks reenter this handler while one is open.
    ''' </summary>
    Private Sub tmrStartUp_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrStartUp.Tick
        Try
            tmrStartUp.Enabled = False
            ScanBadge(True)
            ' The idle state is set only when ScanBadge returns without throwing. Any exception
            ' here is ignored, and the Finally keeps the timer off.
            Globals.CurrentState = Globals.AppState.IDLE
        Catch ex As Exception
        Finally
            tmrStartUp.Enabled = False
        End Try
    End Sub

#Region "Check In/Out with Web Services, Newton, or other sources"


    ''' <summary>
    ''' Shows a tray balloon for 5000 ms. Failures are swallowed so that a notification can never
    ''' interrupt a check-in or check-out.
    ''' </summary>
    Private Sub ShowNotification(ByVal TitleText As String, ByVal MessText As String, ByVal iconType As ToolTipIcon)

        Try

            NotifyInfo.BalloonTipText = MessText
            NotifyInfo.BalloonTipTitle = TitleText
            NotifyInfo.BalloonTipIcon = iconType

            NotifyInfo.ShowBalloonTip(5000)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Reports a single tool check-in to the vision service for the current user. It returns True
    ''' only if the service call does not throw, and on failure it writes the message to the status
    ''' bar and the log.
    ''' </summary>
    Private Function ManualMVCheckIn(ByVal tool As ToolRecord) As Boolean
        Dim success As Boolean

        Try
            Dim NWSAPI As New Newton.FENROZACartService
            NWSAPI.Url = My.Settings.NMVURL
            NWSAPI.Credentials = New Net.NetworkCredential(My.Settings.NMVUID, My.Settings.NMVPW)

            ' Tool IDs are stored with an "MV_" prefix: "MV_42" becomes 42. A remainder that is
            ' not numeric is sent as 999999 instead of failing.
            Dim ToolIDNumber As String = tool.ToolId.Replace("MV_", "")
            Dim IDValue As Integer

            If IsNumeric(ToolIDNumber) Then
                IDValue = CInt(ToolIDNumber)
            Else
                IDValue = 999999
            End If

            NWSAPI.checkInToolID(CurrentUserCheckingInOut.EmployeeId, IDValue)

            success = True

        Catch ex As Exception
            tsslMessage.Text = ex.Message
            AppLogger.LogMsgUncond(Logger.LogLevel.ERR, "Error calling CheckInToolID:  " & ex.Message)

        End Try


        Return success
    End Function

    ''' <summary>
    ''' Check-out counterpart of ManualMVCheckIn. Here a non-numeric ID makes CInt throw, which is
    ''' caught, so the method returns False without calling the service.
    ''' </summary>
    Private Function ManualMVCheckOut(ByVal Tool As ToolRecord) As Boolean
        Dim success As Boolean

        Try


            Dim NWSAPI As New Newton.FENROZACartService
            NWSAPI.Url = My.Settings.NMVURL
            NWSAPI.Credentials = New Net.NetworkCredential(My.Settings.NMVUID, My.Settings.NMVPW)

            Dim ToolIDNumber As String = Tool.ToolId.Replace("MV_", "")
            Dim IDValue As Integer = CInt(ToolIDNumber)

            ' Uses the employee ID of the user signed in by ScanBadge, so a badge must have been
            ' read before this runs.
            NWSAPI.checkOutToolID(CurrentUserCheckingInOut.EmployeeId, IDValue)
            success = True
        Catch ex As Exception
            tsslMessage.Text = ex.Message
            AppLogger.LogMsgUncond(Logger.LogLevel.ERR, "Error calling CheckOutToolID:  " & ex.Message)
        End Try


        Return success
    End Function

    ''' <summary>
    ''' Returns the tools the service reports for a check-in by UserID. On any exception it shows a
    ''' message and returns Nothing, which btnImageItem_Click tests for.
    ''' </summary>
    Private Function CheckInUsingMachineVision(ByVal UserID As String) As Newton.ToolObject()
        Dim retArray() As Newton.ToolObject

        Try
            Dim NWSAPI As New Newton.FENROZACartService
            NWSAPI.Url = My.Settings.NMVURL
            NWSAPI.Credentials = New Net.NetworkCredential(My.Settings.NMVUID, My.Settings.NMVPW)

            retArray = NWSAPI.checkInItems(UserID)

        Catch wse As Net.WebException

            MsgBox("Web Exception:  " & wse.Message)
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally

        End Try


        Return retArray
    End Function

    ''' <summary>
    ''' Forwards UserID, TotalCount and IDdObjects unchanged to checkOutItems. As with check-in, any
    ''' failure returns Nothing after a message box.
    ''' </summary>
    Private Function CheckOutUsingMachineVision(ByVal UserID As String, ByVal TotalCount As Integer, ByVal IDdObjects As Integer) As Newton.ToolObject()
        Dim retArray As Newton.ToolObject()

        Try

            Dim NWSAPI As New Newton.FENROZACartService
            NWSAPI.Url = My.Settings.NMVURL
            NWSAPI.Credentials = New Net.NetworkCredential(My.Settings.NMVUID, My.Settings.NMVPW)

            retArray = NWSAPI.checkOutItems(UserID, TotalCount, IDdObjects)

        Catch wse As Net.WebException

            MsgBox("Web Exception:  " & wse.Message)
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally

        End Try

        Return retArray
    End Function


    ''' <summary>
    ''' Sends an imaging request for the current user and handles the returned tools according to
    ''' CurrentState. The RFID reader is off for the whole operation, and the Finally turns it back
    ''' on even after an early Exit Sub.
    ''' </summary>
    Private Sub btnImageItem_Click(sender As Object, e As EventArgs) Handles btnImageItem.Click

        Dim CheckinOBJ(0) As Newton.ToolObject
        Dim CheckOutOBJ(0) As Newton.ToolObject

        Dim Tool As ToolRecord = Nothing


        SysMgr.DisableRFIDReader()


        Try
            Select Case CurrentState
                Case AppState.CheckIn

                    Dim FileCount As Integer = 0

                    Dim Searching As Boolean

                    ' Check-in path: each returned tool is saved with a photo and shown in the
                    ' list. The status message gives the count, or "Nothing returned" when the
                    ' call failed.
                    CheckinOBJ = CheckInUsingMachineVision(Globals.CurrentUserCheckingInOut.EmployeeId)
                    If CheckinOBJ Is Nothing Then
                        tsslMessage.Text = "Nothing returned"
                        Exit Sub
                    Else

                        tsslMessage.Text = "Found " & CheckinOBJ.Count.ToString & " Items"
                    End If

                    AppLogger.LogMsgUncond(Logger.LogLevel.DEBUG, "Received " & CheckinOBJ.Count.ToString & " Items from Newton")


                    For Each obj As Newton.ToolObject In CheckinOBJ

                        AppLogger.LogMsgUncond(Logger.LogLevel.DEBUG, "Tool " & obj.toolID.ToString & " Received")

                        ' A fresh record is built from each service object and stamped with the
                        ' current user and time before the detail fields are filled.
                        Tool = New ToolRecord(obj)

                        Tool.LastUser = Globals.CurrentUserCheckingInOut
                        Tool.LastSeenDateTime = Now
                        PopulateItemFields(Tool)

                        ' Save a photo
                        Dim Loc As String
                        ' Guarantees a trailing backslash so that the folder and file name join
                        ' correctly whether or not the setting ends with one.
                        If My.Settings.PhotoStorageLocation.EndsWith("\") Then

                            Loc = My.Settings.PhotoStorageLocation
                        Else

                            Loc = My.Settings.PhotoStorageLocation & "\"

                        End If

                        Tool.Quantity = 1

                        ' Finds the first unused numbered file name: if "MV_7_1.jpg" and
                        ' "MV_7_2.jpg" exist, the photo is saved as "MV_7_3.jpg", so earlier
                        ' photos are never overwritten.
                        FileCount = 1
                        Dim NewToolID = Tool.ToolId
                        Dim FileNamePath = Loc & NewToolID & "_" & FileCount.ToString & ".jpg"
                        Searching = True
                        Do While Searching = True ' Check for overwrites
                            If System.IO.File.Exists(FileNamePath) Then
                                FileCount += 1
                                FileNamePath = Loc & NewToolID & "_" & FileCount.ToString & ".jpg"
                            Else
                                Searching = False
                            End If
                        Loop

                        ' save files throught db
                        Try

                            ' Saves the current picTool image and records its path. A failure is
                            ' reported but the loop goes on, so the tool is still saved without
                            ' the photo.
                            VideoHelper.SaveImageCapture(picTool.Image, FileNamePath)
                            Globals.DBMgr.InsertPhotoForTool(Tool.ToolId, FileNamePath)
                        Catch ex As Exception
                            MsgBox("Error saving image file:  " & MellelioCommon.Utilities.getFullErrorMessage(ex))
                        End Try

                        Tool.PhotoFilePaths = Globals.DBMgr.GetPhotosForTool(Tool.ToolId)
                        If lblPictureTotal.Text.StartsWith("0") Then
                            lblPictureTotal.Text = "1 Photo"
                        Else
                            lblPictureTotal.Text = (Tool.PhotoFilePaths.Count + 1).ToString
                        End If
                        ' Calls the save button handler directly with Nothing arguments, so that
                        ' handler must not depend on sender or e.
                        btnSaveItem_Click(Nothing, Nothing)

                        ' Requires a selected list item after the save, otherwise SelectedItems(0)
                        ' throws and the outer Catch reports the error for the whole batch.
                        Me.lvCheckInOut.SelectedItems(0).ImageIndex = 3
                        Me.lvCheckInOut.SelectedItems(0).Tag = Tool

                    Next

                Case AppState.CheckOut
                    Dim AdditionalTools As New List(Of Newton.ToolObject)
                    ' Check-out path: each returned tool is matched to the database and marked
                    ' out, and unknown tools are collected for review.
                    CheckOutOBJ = CheckOutUsingMachineVision(CurrentUserCheckingInOut.EmployeeId, 2, 2)

                    If CheckOutOBJ Is Nothing Then
                        tsslMessage.Text = "There was nothing returned"
                        Exit Sub
                    End If

                    AppLogger.LogMsgUncond(Logger.LogLevel.DEBUG, "Returned " & CheckOutOBJ.Count.ToString & " items from Newton")

                    For Each obj As Newton.ToolObject In CheckOutOBJ

                        AppLogger.LogMsgUncond(Logger.LogLevel.DEBUG, "Returned Imaged Item:  " & obj.toolID.ToString)

                        ' An ID of -1 is treated like an ID missing from the database: both are
                        ' listed together in the error dialogs below.
                        If obj.toolID = -1 Then
                            AdditionalTools.Add(obj)
                        Else
                            ' Database tool IDs are the service ID with the "MV_" prefix, the
                            ' reverse of the stripping done in ManualMVCheckIn.
                            If Globals.DBMgr.ToolExists("MV_" & obj.toolID.ToString) Then
                                Tool = Globals.DBMgr.LookupToolByToolID("MV_" & obj.toolID.ToString)
                                If Tool IsNot Nothing Then
                                    Tool.LastUser = Globals.CurrentUserCheckingInOut
                                    ' A tool taken from a zone other than the one on record still
                                    ' proceeds, but first an exception activity is logged and the
                                    ' user is told where it should be.
                                    If Tool.CurrentZone <> CurrentZone Then
                                        If Tool.CurrentZone = "" Then
                                            MsgBox("This tool is supposed to be checked in to 'unknown' zone.  An exception report is being created")
                                        Else
                                            MsgBox("This tool is supposed to be checked in to " & Tool.CurrentZone & ".  An exception report is being created")
                                        End If
                                        Tool.Remarks = "Exception - Tool was checked out of a zone that it was not supposed to be in"
                                        DBMgr.InsertActivityRecord(Tool, "Out")
                                    End If
                                    Dim Zone As String = ""
                                    ' Zone is passed into the lookup and then shown in the
                                    ' policy-violation prompt when the tool is not recorded as
                                    ' checked in.
                                    If DBMgr.IsToolCheckedInToZone(Tool.ToolId, Zone) Then
                                        Tool.ToolStatus = ToolRecord.ToolStatusEnum.CheckedOut

                                        ' Update display if tool is already seen
                                        For Each lvi As ListViewItem In Me.lvCheckInOut.Items
                                            ' Rows are matched on their text, the tool ID. Only
                                            ' the first match is updated, and a tool not already
                                            ' listed is marked checked out without any list
                                            ' change.
                                            If lvi.Text = Tool.ToolId Then
                                                Dim oTool As ToolRecord = CType(lvi.Tag, ToolRecord)
                                                ' When the listed record's quantity is 1 or less,
                                                ' the new record's quantity is set to zero before it
                                                ' replaces the row's tag and the quantity column is
                                                ' refreshed.
                                                If oTool.Quantity <= 1 Then Tool.Quantity = 0
                                                lvi.Tag = Tool
                                                lvi.SubItems(2).Text = Tool.Quantity.ToString
                                                lvi.BackColor = Color.LightGreen
                                                PopulateItemFields(Tool)
                                                DisableDetails()
                                                Exit For
                                            End If
                                        Next
                                    Else
                                        ' current item is already checked in!
                                        tmrLastID.Enabled = False
                                        tmrLastID.Enabled = True

                                        ' The remark typed by the user becomes part of the
                                        ' violation record, and the tool's status is set to
                                        ' unknown.
                                        Dim Remark = InputBox("THIS TOOL IS SUPPOSED TO BE CHECKED OUT ALREADY! (Zone = " & Zone & ")" & vbNewLine & "Please enter remarks below to explain why this happened.", "Policy Violation")

                                        Tool.ToolStatus = ToolRecord.ToolStatusEnum.UnKnown

                                        Tool.Remarks = "Policy Violation - Item checking out of zone while already out of zone.  Reason:  " & Remark

                                        DBMgr.InsertActivityRecord(Tool, "OUT")
                                        tsslMessage.Text = "This item is marked as being checked out"
                                        ShowNotification("Checked Out", "This item is marked as being checked out", ToolTipIcon.Warning)
                                    End If
                                Else
                                    ' Turning the timer off and on restarts its interval, the same
                                    ' as in the violation branch above.
                                    tmrLastID.Enabled = False
                                    tmrLastID.Enabled = True
                                    tsslMessage.Text = "Unknown Item - Tag Not Associated"
                                    ShowNotification("Unknown Item", "Tag is not associated with an item or person", ToolTipIcon.Info)
                                End If
                            Else
                                AdditionalTools.Add(obj)
                            End If
                        End If
                    Next

                    ' One modal error form is shown per unmatched tool, in the order the service
                    ' returned them.
                    If AdditionalTools.Count > 0 Then

                        For Each obj As Newton.ToolObject In AdditionalTools

                            Dim ErrorForm As frmImageError = Nothing
                            Dim MessageString As String = "This tool (" & obj.toolID & ") can't be found in the database.  Please verify that this is correct"

                            ErrorForm = New frmImageError(obj, MessageString)
                            ErrorForm.ShowDialog()

                        Next

                    End If


            End Select


        Catch ex As Exception
            MsgBox(MellelioCommon.Utilities.getFullErrorMessage(ex))

        Finally

            ' Runs on every exit path, including the early Exit Sub statements and the outer
            ' Catch, so the reader is never left disabled.
            SysMgr.EnableRFIDReader()

        End Try

    End Sub

#End Region

End Class
