' Handles the main form's RFID reader status, the check-in/check-out list and the item detail
' editor. Status events from either reader controller come in on any thread and are sent to the UI
' thread, where they restyle the status strip label and start or stop a flashing timer. Item
' details move from a list row's Tag ToolRecord into the edit fields, and back into the record and
' the row when saved. Save All then writes each listed record to the database according to
' CurrentState. The RFID reader is disabled while saving or cancelling and enabled again after an
' item is saved or its details are cancelled.
Imports System.Threading
Imports RenleTro.Logger
Imports RenleTro.RFID.NXP
Imports RenleTro.RFID.ISO15693
Imports System.IO.Ports
Imports System.Net.Sockets
Imports WebCam_Capture
Imports RenleTro
Imports MellelioCommon

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Reader Control Events"

    ''' <summary>
    ''' Restyles the status label for one reader task value. Flashing is stopped before the Select
    ''' because stopping resets BackColor to mScanFlashColors(0), which would otherwise overwrite
    ''' the color chosen below. It is started only after the Select, so the timer takes over the
    ''' color from its first tick.
    ''' </summary>
    Private Sub UpdateL400State(ByVal Status As L400Controller.ReaderTask)

        If Not Status = L400Controller.ReaderTask.AutoInventory Then
            '
            ' Be sure to stop flashing when no longer scanning 
            '
            FlashRFIDScanning(False)
        End If
        Select Case Status
            Case L400Controller.ReaderTask.AutoInventory
                tsslReaderStatus.Text = "(( Scanning ))"
                tsslReaderStatus.ForeColor = Color.Black
                tsslReaderStatus.BackColor = Color.LimeGreen
            Case L400Controller.ReaderTask.Errored
                tsslReaderStatus.Text = "Error"
                tsslReaderStatus.ForeColor = Color.White
                tsslReaderStatus.BackColor = Color.Red
            Case L400Controller.ReaderTask.GetReaderStatus
                tsslReaderStatus.Text = "Getting Status"
                tsslReaderStatus.ForeColor = Color.Black
                tsslReaderStatus.BackColor = Color.LimeGreen
            Case L400Controller.ReaderTask.Idle
                tsslReaderStatus.Text = "On-Line"
                tsslReaderStatus.ForeColor = Color.Black
                tsslReaderStatus.BackColor = Color.LimeGreen
            Case L400Controller.ReaderTask.Initializing
                tsslReaderStatus.Text = "Initializing"
                tsslReaderStatus.ForeColor = Color.Black
                tsslReaderStatus.BackColor = Color.Yellow
            Case L400Controller.ReaderTask.Stopped
                tsslReaderStatus.Text = "Stopped"
                tsslReaderStatus.ForeColor = Color.White
                tsslReaderStatus.BackColor = Color.Red
            Case Else
                ' Unlisted task values show their numeric value, so a value of 9 is shown as "? 9
                ' ?" on red.
                tsslReaderStatus.Text = "? " & CByte(Status).ToString & " ?"
                tsslReaderStatus.ForeColor = Color.White
                tsslReaderStatus.BackColor = Color.Red
        End Select
        If Status = L400Controller.ReaderTask.AutoInventory Then
            '
            ' Be sure to start flashing when scanning only
            '
            FlashRFIDScanning(True)

        End If

    End Sub
    ''' <summary>
    ''' Controller events can be raised off the UI thread. BeginInvoke queues this same method on
    ''' the UI thread without waiting for it, and there InvokeRequired is False, so the label is
    ''' updated. Exceptions are only logged, with no detail from ex.
    ''' </summary>
    Public Sub mL400Ctrl_StatusChange(ByVal sender As L400Controller, ByVal Status As L400Controller.ReaderTask)
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New L400Controller.StatusChangeDelegate(AddressOf mL400Ctrl_StatusChange), sender, Status)
            Else
                '
                ' We are on the proper gui thread and may access controls
                UpdateL400State(Status)
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Normal, "frmMain: Exception in mL400Ctrl_StatusChange")
        End Try

    End Sub
    ''' <summary>
    ''' Works like the L400 handler: it marshals to the UI thread with BeginInvoke, then passes the
    ''' status to UpdateS002State. Any exception only writes a fixed log line.
    ''' </summary>
    Public Sub mS002Ctrl_StatusChange(ByVal Sender As S002Controller, ByVal Status As S002Controller.ReaderTask)

        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New S002Controller.StatusChangeDelegate(AddressOf mS002Ctrl_StatusChange), Sender, Status)
            Else
                ' We are on the proper gui thread and may access controls
                '
                Call UpdateS002State(Status)

            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Normal, "frmMain: Exception in mS002Ctrl_StatusChange")
        End Try

    End Sub
    ''' <summary>
    ''' Toggles mScanFlashState between 0 and 1 with Xor 1 and uses it as the index into the
    ''' two-entry color array. With the 500 ms interval the color changes twice a second, so one
    ''' full cycle takes 1 second.
    ''' </summary>
    Private Sub tmrScanFlasher_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrScanFlasher.Tick
        Me.mScanFlashState = (Me.mScanFlashState Xor 1)
        Me.tsslReaderStatus.BackColor = Me.mScanFlashColors(mScanFlashState)
    End Sub
    ''' <summary>
    ''' True restarts the flash at index 0 with a 500 ms interval. False stops the timer and leaves
    ''' the label on color 0, so it never stays on the alternate color.
    ''' </summary>
    Private Sub FlashRFIDScanning(ByVal State As Boolean)

        If State Then
            Me.mScanFlashState = 0
            Me.tmrScanFlasher.Interval = 500
            Me.tmrScanFlasher.Enabled = True
        Else
            Me.tmrScanFlasher.Enabled = False
            Me.tsslReaderStatus.BackColor = Me.mScanFlashColors(0)
        End If

    End Sub
    ''' <summary>
    ''' Turns on auto scanning only for the controller that matches the configured reader type. Any
    ''' other type does nothing.
    ''' </summary>
    Private Sub StartReader()

        Select Case SysMgr.Reader_Type
            Case SystemManager.ReaderType.L400
                SysMgr.L400Ctrl.AutoScanning = True
            Case SystemManager.ReaderType.S002
                SysMgr.S002Ctrl.AutoScanning = True
        End Select

    End Sub
    ''' <summary>
    ''' Mirrors StartReader and turns off auto scanning on the active controller only.
    ''' </summary>
    Private Sub PauseReader()

        Select Case SysMgr.Reader_Type
            Case SystemManager.ReaderType.L400
                SysMgr.L400Ctrl.AutoScanning = False
            Case SystemManager.ReaderType.S002
                SysMgr.S002Ctrl.AutoScanning = False
        End Select

    End Sub

#End Region

    ''' <summary>
    ''' booIsClosing makes this run once. Me.Close() below raises FormClosing again, and that second
    ''' call skips straight to Finally. The reader is shut down only if its controller exists and
    ''' reports a connection. Each user in CurrentUsers then gets an "O" login record, and a failure
    ''' is logged as a warning without stopping the loop. End in Finally ends the whole process
    ''' whether or not anything above threw.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If Not booIsClosing Then
                booIsClosing = True
                Select Case SysMgr.Reader_Type
                    Case SystemManager.ReaderType.L400
                        If Not IsNothing(SysMgr.L400Ctrl) Then
                            If SysMgr.L400Ctrl.IsConnected Then
                                SysMgr.L400Ctrl.Shutdown()
                            End If
                        End If
                    Case SystemManager.ReaderType.S002
                        If Not IsNothing(SysMgr.S002Ctrl) Then
                            If SysMgr.S002Ctrl.IsConnected Then
                                SysMgr.S002Ctrl.Shutdown()
                            End If
                        End If
                End Select

                Dim U As EmployeeRecord
                For Each U In CurrentUsers
                    If Not DBMgr.InsertUserLogin(U, "O") Then
                        AppLogger.LogMsgUncond(LogLevel.Warning, "Error logging app user Out")
                    End If
                Next

                Me.Close()
            End If
        Catch ex As Exception
        Finally
            End
        End Try
    End Sub
    ''' <summary>
    ''' Resets the detail editor to its blank defaults: disposition 1 selected, no picture, and no
    ''' photo list in picTool.Tag. Exceptions are swallowed.
    ''' </summary>
    Private Sub ClearDetailFields()
        Try
            lblTagID.Text = ""
            txtRemarks.Text = ""
            txtDescription.Text = ""
            txtToolID.Text = ""
            chkInspected.Checked = False
            chkLanyard.Checked = False
            rbDispo1.Checked = True
            picTool.ImageLocation = ""
            lblPictureTotal.Text = "0 Photos"
            picTool.Tag = Nothing
            txtQuantityCheckedIn.Text = ""
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Copies a ToolRecord into the detail editor and does nothing for Nothing. The picture is
    ''' cleared before any branch, so an earlier tool's image never stays on screen.
    ''' </summary>
    Private Sub PopulateItemFields(ByVal TR As ToolRecord)
        Try

            If Not TR Is Nothing Then
                lblTagID.Text = TR.TagID
                txtRemarks.Text = TR.Remarks
                txtQuantityCheckedIn.Text = TR.Quantity.ToString
                chkInspected.Checked = TR.Inspected
                chkLanyard.Checked = TR.Lanyard

                If Not TR Is Nothing Then
                    txtDescription.Text = TR.Description
                    txtToolID.Text = TR.ToolId
                Else
                    txtToolID.Text = TR.ToolId
                End If
                ' Clear the picture before setting anything
                picTool.ImageLocation = ""
                picTool.Image = Nothing
                ' With a photo path list, an empty list shows "0 Photos" and returns before the
                ' camera timer is touched. Otherwise the live VideoCam is stopped, the first path
                ' is shown, tmrCamera is enabled, and the whole list is kept in picTool.Tag.
                ' Without a list, the record's PhotoImage is shown instead.
                If Not TR.PhotoFilePaths Is Nothing Then
                    ' make sure the videocam stops 
                    If TR.PhotoFilePaths.Count = 0 Then
                        lblPictureTotal.Text = "0 Photos"
                        Exit Sub
                    End If
                    Try
                        If Not VideoCam Is Nothing Then
                            VideoCam.Stop()
                        End If
                    Catch ex As Exception

                    End Try
                    lblPictureTotal.Text = TR.PhotoFilePaths.Count.ToString & " Photos"
                    picTool.ImageLocation = TR.PhotoFilePaths.Item(0)
                    tmrCamera.Enabled = True
                    picTool.Tag = TR.PhotoFilePaths
                Else

                    Try
                        picTool.Image = TR.PhotoImage
                    Catch ex As Exception

                    End Try

                End If
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Warning, "Error populating item details:  " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Commits the whole check-in/out list for CurrentState. The reader is disabled at the start
    ''' and again in Finally, and the check-in and check-out buttons are re-enabled on every path.
    ''' In InitializeTags state it only hides the panel.
    ''' </summary>
    Private Sub btnSaveAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAll.Click
        SysMgr.DisableRFIDReader()
        Try
            Select Case CurrentState
                Case AppState.InitializeTags
                    pnlCheckInOut.Visible = False
                Case AppState.CheckIn

                    ' The "I" login record is written before the rows are checked. Any Tomato row
                    ' then aborts the save, and because that exit skips the reset further down,
                    ' CurrentUserCheckingInOut stays set for another try.
                    DBMgr.InsertUserLogin(CurrentUserCheckingInOut, "I")
                    For Each LVI As ListViewItem In Me.lvCheckInOut.Items
                        If LVI.BackColor = Color.Tomato Then
                            MsgBox("Please make sure all the items in the list are green before trying to save")
                            Exit Sub
                        End If
                    Next

                    For Each LVI As ListViewItem In Me.lvCheckInOut.Items
                        Dim TR As ToolRecord
                        TR = CType(LVI.Tag, ToolRecord)
                        ' Consumed and Installed records keep their status, and every other status
                        ' becomes CheckedIn. Each record is stamped with the check-in user's
                        ' names, the current time, the work group and the zone, and then saved. A
                        ' success notification is shown for each record saved.
                        If Not TR.ToolStatus = ToolRecord.ToolStatusEnum.Consumed AndAlso _
                             Not TR.ToolStatus = ToolRecord.ToolStatusEnum.Installed Then
                            TR.ToolStatus = ToolRecord.ToolStatusEnum.CheckedIn
                        End If

                        If TR.LastUser Is Nothing Then
                            TR.LastUser = New EmployeeRecord
                        End If

                        If CurrentUserCheckingInOut IsNot Nothing Then
                            TR.LastUser.FirstName = CurrentUserCheckingInOut.FirstName
                            TR.LastUser.LastName = CurrentUserCheckingInOut.LastName
                        End If

                        TR.LastSeenDateTime = Now()
                        TR.CurrentWorkGroup = CurrentWorkGroup
                        TR.CurrentZone = CurrentZone

                        If Not DBMgr.SaveTool(TR) Then
                            MsgBox("Error updating tool Status")
                        Else
                            ShowNotification("Success", "Items Saved Successfully", ToolTipIcon.Info)
                        End If

                        ' The MV_ prefix test is case-insensitive through ToUpper, so "mv_12" also
                        ' takes the ManualMVCheckIn path.
                        If TR.ToolId.ToUpper.StartsWith("MV_") Then

                            ManualMVCheckIn(TR)

                        End If

                        If Not DBMgr.InsertActivityRecord(TR, "IN") Then
                            MsgBox("There was an error inserting Activity Record for:  " & TR.Description)
                        End If
                    Next
                    pnlCheckInOut.Visible = False
                    LoadWorkGroupRecords(CurrentWorkGroup)

                ' Check-out writes only rows colored LightGreen, and other rows are left
                ' unchanged. Each record is marked CheckedOut and gets its "OUT" activity record
                ' before being saved with an empty zone. Failures show a message and the loop
                ' continues.
                Case AppState.CheckOut
                    DBMgr.InsertUserLogin(CurrentUserCheckingInOut, "O")
                    For Each LVI As ListViewItem In Me.lvCheckInOut.Items
                        If LVI.BackColor = Color.LightGreen Then
                            Dim TR As ToolRecord
                            TR = CType(LVI.Tag, ToolRecord)
                            TR.ToolStatus = ToolRecord.ToolStatusEnum.CheckedOut
                            If Not DBMgr.InsertActivityRecord(TR, "OUT") Then
                                MsgBox("There was an error saving item:  " & TR.Description)
                            End If
                            TR.CurrentZone = ""
                            If Not DBMgr.SaveTool(TR) Then
                                MsgBox("Error saving Tool:  " & TR.Description)
                            End If
                            If TR.ToolId.ToUpper.StartsWith("MV_") Then

                                ManualMVCheckOut(TR)

                            End If
                        End If
                    Next
                    pnlCheckInOut.Visible = False
                    LoadWorkGroupRecords(CurrentWorkGroup)
            End Select


            ' Runs only after a full pass through the Select, so the user and photo are cleared
            ' only when the save was not aborted.
            CurrentUserCheckingInOut = Nothing
            picUserPhoto.Image = Nothing
        Catch ex As Exception
            MsgBox(MellelioCommon.Utilities.getFullErrorMessage(ex))
        Finally
            SysMgr.DisableRFIDReader()
            btnCheckInTools.Enabled = True
            btnCheckOutTools.Enabled = True

        End Try
    End Sub
    Private Sub btnAddNewItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNewItem.Click
        ClearDetailFields()
        EnableDetails()
    End Sub
    ''' <summary>
    ''' Whatever the loop does, Finally always hides the panel, forgets the current user and
    ''' disables the reader, even after an exception.
    ''' </summary>
    Private Sub btnCancelCheckInOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelCheckInOut.Click
        Try
            Dim TR As ToolRecord = Nothing
            btnCheckInTools.Enabled = True
            btnCheckOutTools.Enabled = True
            picUserPhoto.Image = Nothing
            For Each LVI As ListViewItem In Me.lvCheckInOut.Items
                Select Case CurrentState
                    Case AppState.CheckIn
                        TR = CType(LVI.Tag, ToolRecord)
                    Case AppState.CheckOut
                        TR = CType(LVI.Tag, ToolRecord)
                End Select
            Next

        Catch ex As Exception
        Finally
            pnlCheckInOut.Visible = False
            CurrentUserCheckingInOut = Nothing
            SysMgr.DisableRFIDReader()
        End Try
    End Sub
    ''' <summary>
    ''' Validates the detail editor, then either updates the listed record whose TagID matches
    ''' lblTagID or builds a new record. Quantity must be non-blank and IsNumeric, and description
    ''' must be non-blank.
    ''' </summary>
    Private Sub btnSaveItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveItem.Click
        Dim Found As Boolean
        Dim TR As ToolRecord = Nothing
        Found = False
        Dim LVItemFound As ListViewItem = Nothing

        Try
            If txtQuantityCheckedIn.Text <> "" Then
                If Not IsNumeric(txtQuantityCheckedIn.Text) Then
                    MsgBox("You must enter a valid quantity", MsgBoxStyle.OkOnly, "Enter Quantity")
                    txtQuantityCheckedIn.Focus()
                    Exit Sub
                End If
            Else
                MsgBox("You must enter a valid quantity", MsgBoxStyle.OkOnly, "Enter Quantity")
                txtQuantityCheckedIn.Focus()
                Exit Sub
            End If

            If txtDescription.Text = "" Then
                MsgBox("You must enter a description for this item", MsgBoxStyle.OkOnly, "Enter Description")
                txtDescription.Focus()
                Exit Sub
            End If

            ' Finds the first row whose record TagID equals the label text. A blank label can
            ' match a row that also has a blank TagID.
            For Each LVI As ListViewItem In Me.lvCheckInOut.Items
                TR = CType(LVI.Tag, ToolRecord)
                If TR.TagID = lblTagID.Text Then
                    Found = True
                    LVItemFound = LVI
                    Exit For
                End If
            Next

            If Found Then

                If TR Is Nothing Then
                    tmrLastID.Enabled = False
                    tmrLastID.Enabled = True
                    tsslMessage.Text = "something weird is going on"
                    Exit Sub
                End If

                ' Overwrites the matched record with the editor values. CInt rounds a numeric
                ' quantity such as "2.5" to 2, because .5 rounds to the even number. The status
                ' changes only when a disposition radio button is checked, and otherwise it stays
                ' as it was.
                TR.LastUser = CurrentUserCheckingInOut
                TR.ToolId = txtToolID.Text
                TR.Description = txtDescription.Text
                TR.CurrentZone = CurrentZone
                TR.CurrentWorkGroup = CurrentWorkGroup
                TR.Remarks = txtRemarks.Text
                TR.SerialNumber = txtSerialNumber.Text
                TR.Quantity = CInt(txtQuantityCheckedIn.Text)
                TR.LastSeenDateTime = Now()
                TR.Inspected = chkInspected.Checked
                TR.Lanyard = chkLanyard.Checked

                ' rbDispo1 gives CheckedIn and rbDispo2 gives Consumed.
                If rbDispo1.Checked Then
                    TR.ToolStatus = ToolRecord.ToolStatusEnum.CheckedIn
                End If
                If rbDispo2.Checked Then
                    TR.ToolStatus = ToolRecord.ToolStatusEnum.Consumed
                End If


                If Not LVItemFound Is Nothing Then
                    LVItemFound.Tag = TR
                    ' Subitem columns 1 to 4 hold description, quantity, inspected and lanyard,
                    ' and column 7 holds remarks. Columns 5 and 6 are not touched here.
                    LVItemFound.SubItems(1).Text = TR.Description
                    LVItemFound.SubItems(2).Text = TR.Quantity.ToString
                    If TR.Inspected Then
                        LVItemFound.SubItems(3).Text = "Yes"
                    Else
                        LVItemFound.SubItems(3).Text = "No"
                    End If
                    If TR.Lanyard Then
                        LVItemFound.SubItems(4).Text = "Yes"
                    Else
                        LVItemFound.SubItems(4).Text = "No"
                    End If
                    LVItemFound.SubItems(7).Text = TR.Remarks
                End If

            Else
                ' An untagged item outside InitializeTags needs a Yes to continue. The generated
                ' "MAN" ID is then used as both the tag ID and the tool ID, and the reader is
                ' disabled. No or Cancel stops the save. In InitializeTags a blank tag is accepted
                ' without asking.
                If lblTagID.Text = "" AndAlso
                    Not CurrentState = AppState.InitializeTags Then

                    If MsgBox("This item does not have an RFID tag, enter anyway?", MsgBoxStyle.YesNoCancel, "Not RFID Enabled") = MsgBoxResult.Yes Then
                        lblTagID.Text = CreateFENROZATagID("MAN")
                        txtToolID.Text = lblTagID.Text
                        SysMgr.DisableRFIDReader()
                    Else
                        Exit Sub
                    End If

                End If

                ' A blank tool ID gets its own generated "MAN" ID. It is made by a separate call,
                ' so it usually differs from any generated tag ID.
                If txtToolID.Text = "" Then
                    txtToolID.Text = CreateFENROZATagID("MAN")
                End If
                TR = New ToolRecord(txtToolID.Text, txtDescription.Text)
                TR.LastUser = CurrentUserCheckingInOut
                TR.TagID = lblTagID.Text
                TR.CurrentZone = CurrentZone
                TR.CurrentWorkGroup = CurrentWorkGroup
                TR.Remarks = txtRemarks.Text

                ' The status of a new record follows the form state. Check-in uses the
                ' disposition, check-out gives CheckedOut, and tag initialization or any other
                ' state gives UnKnown.
                Select Case CurrentState
                    Case AppState.InitializeTags
                        TR.ToolStatus = ToolRecord.ToolStatusEnum.UnKnown
                    Case AppState.CheckIn
                        If rbDispo2.Checked Then
                            TR.ToolStatus = ToolRecord.ToolStatusEnum.Consumed
                        Else
                            TR.ToolStatus = ToolRecord.ToolStatusEnum.CheckedIn
                        End If
                    Case AppState.CheckOut
                        TR.ToolStatus = ToolRecord.ToolStatusEnum.CheckedOut
                    Case Else
                        TR.ToolStatus = ToolRecord.ToolStatusEnum.UnKnown
                End Select

                TR.Quantity = CInt(txtQuantityCheckedIn.Text)
                TR.LastSeenDateTime = Now()
                TR.Inspected = chkInspected.Checked
                TR.Lanyard = chkLanyard.Checked

                ' The database insert happens only when no tool with this ToolId exists. An
                ' existing tool is added to the list but not written here, which leaves that to
                ' Save All.
                If Not DBMgr.ToolExists(TR.ToolId) Then

                    If TR.ToolId Is Nothing Then
                        TR.ToolId = TR.TagID
                    End If

                    If Not DBMgr.InsertTool(TR) Then
                        ' Turning tmrLastID off and on again restarts its interval from the moment
                        ' the error message is shown.
                        tmrLastID.Enabled = False
                        tmrLastID.Enabled = True
                        tsslMessage.Text = "Error inserting tag association record"
                    Else
                        ShowNotification("Tool Inserted", "Tool inserted into database successfully", ToolTipIcon.Info)
                    End If

                End If
            End If


            ' New records are added as white rows. A matched record has its row refreshed again
            ' from the editor text, and the loop stops at the first row whose TagID matches.
            If Not Found Then
                ' Add this record to the list
                AddRecordToCheckInOutListView(TR, Color.White, True)
            Else

                For Each LVI As ListViewItem In Me.lvCheckInOut.Items
                    TR = CType(LVI.Tag, ToolRecord)
                    If TR.TagID = lblTagID.Text Then
                        LVI.Tag = TR
                        LVI.SubItems(1).Text = txtDescription.Text
                        LVI.SubItems(2).Text = txtQuantityCheckedIn.Text
                        If TR.Inspected Then
                            LVI.SubItems(3).Text = "Yes"
                        Else
                            LVI.SubItems(3).Text = "No"
                        End If
                        If TR.Lanyard Then
                            LVI.SubItems(4).Text = "Yes"
                        Else
                            LVI.SubItems(4).Text = "No"
                        End If
                        LVI.SubItems(7).Text = txtRemarks.Text
                        Exit For
                    End If
                Next
            End If

            ' Success clears the editor and turns the reader back on for the next tag. Any
            ' exception shows the full error message and leaves the editor filled.
            ClearDetailFields()
            SysMgr.EnableRFIDReader()

        Catch ex As Exception
            MsgBox("Error saving item:  " & MellelioCommon.Utilities.getFullErrorMessage(ex))
        End Try
    End Sub
    ''' <summary>
    ''' Builds an ID from the prefix, an 11-character month-day-hour-minute-millisecond stamp and a
    ''' 5-digit random number. Random.Next's upper bound is exclusive, so the number runs from 10000
    ''' to 99998. With "MAN" the ID is 3 + 11 + 5 = 19 characters. A new Random each call is seeded
    ''' from the clock, so calls very close together can repeat the random part.
    ''' </summary>
    Private Function CreateFENROZATagID(ByVal Prefix As String) As String

        Dim rnd As New Random
        Dim RandomNumber As Integer = rnd.Next(10000, 99999)

        Return Prefix & Format(Now(), "MMddHHmmfff") & RandomNumber.ToString

    End Function
    ''' <summary>
    ''' Drops the edit without saving, re-enables the reader, locks the detail controls and sets
    ''' LastTagID back to 0. Exceptions are swallowed.
    ''' </summary>
    Private Sub btnCancelDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelDetails.Click
        Try
            ClearDetailFields()
            SysMgr.EnableRFIDReader()
            DisableDetails()
            LastTagID = 0
        Catch ex As Exception
        End Try
    End Sub
    Private Sub lvCheckInOut_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lvCheckInOut.SelectedIndexChanged
        Dim selectedItem As ListViewItem = Nothing
        Try

            ' Details load only when exactly one row is selected. With none or several, the
            ' selection is cleared and selectedItem stays Nothing, so reading its Tag throws into
            ' the empty Catch and the editor is left as it was.
            If Me.lvCheckInOut.SelectedItems.Count = 1 Then
                selectedItem = Me.lvCheckInOut.SelectedItems.Item(0)
            Else
                Me.lvCheckInOut.SelectedItems.Clear()
            End If

            Dim TR As ToolRecord
            TR = CType(selectedItem.Tag, ToolRecord)
            PopulateItemFields(TR)
            EnableDetails()
            ' The manual check-out button is shown only in CheckOut state, and nothing in this
            ' method hides it again.
            If CurrentState = AppState.CheckOut Then
                btnManualCheckOut.Visible = True
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Zones are loaded into AllZones before the picker opens, and a failed load stops here. After
    ''' the modal frmZoneSelect closes, CurrentZone is shown, saved as LastZone in user settings,
    ''' and used when the work group records are reloaded.
    ''' </summary>
    Private Sub lblZoneValue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblZoneValue.Click
        Try
            If Not DBMgr.GetZones(AllZones) Then

                MsgBox("Unable to get zones")
                Exit Sub
            End If

            Dim frm As New frmZoneSelect
            frm.ShowDialog()
            Me.lblZoneValue.Text = CurrentZone
            My.Settings.LastZone = CurrentZone
            My.Settings.Save()
            LoadWorkGroupRecords(CurrentWorkGroup)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


End Class
