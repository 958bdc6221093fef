Imports MellelioCommon.AlertManager
Imports MellelioCommon.Utilities

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Check in Checkout Controls"
    Private Sub btnTakePicture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTakePicture.Click
        Dim PhotoNumber As Integer
        Dim FileName As String = ""
        Dim Searching As Boolean = True

        Dim PhotoPathOnlyFileName As String = ""
        Dim PhotoPathOnlyDirectory As String

        Dim ToolRecordToUpdate As ToolRecord = Nothing
        Dim PhotoFileNameToSave As String
        Try
            If lvCheckInOut.Items.Count = 0 Then
                MsgBox("There are no items in the list to save this picture to.  If you are creating a new item, click on the 'Save Item' button to save it first, then try taking the picture again.", , "Nothing in the list")
                Return
            End If

            If lvCheckInOut.SelectedItems.Count = 0 Then
                MsgBox("Please select an item from the list to assign the picture to, then try again." & vbCrLf & "If you are creating a new item, click on the 'Save Item' button first, then try taking the picture again.", , "Select Item")
                Return
            End If

            ' Each row's Tag holds its ToolRecord. The row's Tag is written back below once the
            ' photo list is reloaded.
            ToolRecordToUpdate = CType(Me.lvCheckInOut.SelectedItems(0).Tag, ToolRecord)

            'If no TagID is present, it means that this part does not have an RFID tag attached to it.  In order to track it, we will create 
            'a TagID for it in MAN000001 format which means:  'Manual 000001'
            If ToolRecordToUpdate.TagID = "" Then
                Dim answer As MsgBoxResult
                answer = MsgBox("There is no tag id present for this item." & vbCrLf & _
                                "If this item is not going to be tagged, an ID can be created for it." & vbCrLf & _
                                "Would you like to create an Identification for this item?", MsgBoxStyle.YesNoCancel, "Create Item Identifier?")
                ' Only Yes creates an ID, and only lblTagID is set. No and Cancel both carry on
                ' and the photo is still saved.
                If answer = MsgBoxResult.Yes Then

                    Me.lblTagID.Text = CreateFENROZATagID("MAN")
                End If
            End If

            ' Makes sure the path ends in a backslash so it can be joined to the file name:
            ' "C:\Photos" becomes "C:\Photos\".
            If My.Settings.PhotoStorageLocation.EndsWith("\") Then
                PhotoPathOnlyDirectory = My.Settings.PhotoStorageLocation
            Else
                PhotoPathOnlyDirectory = My.Settings.PhotoStorageLocation & "\"
            End If

            'Need to make sure that directory exists
            If Not IO.Directory.Exists(PhotoPathOnlyDirectory) Then
                Try
                    IO.Directory.CreateDirectory(PhotoPathOnlyDirectory)
                Catch ex As Exception
                    ' Returns before the camera is stopped, so the live feed keeps running.
                    MsgBox("Error trying to create directory to save photos.  In order to save photos, the directory " & _
                           PhotoPathOnlyDirectory & " must exist")
                    Return
                End Try
            End If


            ' Picks the lowest free number for this ToolId, starting at 1. If ToolId_1.jpg and
            ' ToolId_2.jpg exist, the photo goes to ToolId_3.jpg. If ToolId_1.jpg is missing while
            ' ToolId_2.jpg exists, number 1 is reused.
            PhotoNumber = 1
            PhotoPathOnlyFileName = ToolRecordToUpdate.ToolId
            PhotoFileNameToSave = PhotoPathOnlyDirectory & PhotoPathOnlyFileName & "_" & PhotoNumber.ToString & ".jpg"
            Do While Searching

                If IO.File.Exists(PhotoFileNameToSave) Then
                    'File Exists, need to iterate to the next number
                    PhotoNumber += 1
                    PhotoFileNameToSave = PhotoPathOnlyDirectory & PhotoPathOnlyFileName & "_" & PhotoNumber.ToString & ".jpg"
                Else
                    Searching = False
                End If
            Loop

            If ToolRecordToUpdate IsNot Nothing Then
                ' The live feed is stopped before picTool.Image is written to disk.
                VideoCam.Stop()
                If ToolRecordToUpdate IsNot Nothing Then

                    VideoHelper.SaveImageCapture(Me.picTool.Image, PhotoFileNameToSave)
                    DBMgr.InsertPhotoForTool(ToolRecordToUpdate.ToolId, PhotoFileNameToSave)
                Else
                    VideoHelper.SaveImageCapture(Me.picTool.Image, My.Settings.PhotoStorageLocation & "Photo.jpg")

                    DBMgr.InsertPhotoForTool(Me.lblTagID.Text, FileName)
                End If

                'Update Gui for Number of pictures for this tool
                If Me.lblPictureTotal.Text.StartsWith("0") Then
                    Me.lblPictureTotal.Text = "1 Photo"
                Else
                    ' The count is read before PhotoFilePaths is refreshed below, so the + 1
                    ' covers the photo just saved. Two stored paths show as "3", a bare number
                    ' with no "Photos" suffix.
                    Me.lblPictureTotal.Text = (ToolRecordToUpdate.PhotoFilePaths.Count + 1).ToString

                End If
                ' Reloaded from the database so the next photo taken counts from the stored set.
                ToolRecordToUpdate.PhotoFilePaths = DBMgr.GetPhotosForTool(ToolRecordToUpdate.ToolId)
                Me.lvCheckInOut.SelectedItems(0).ImageIndex = 3
                Me.lvCheckInOut.SelectedItems(0).Tag = ToolRecordToUpdate

            Else
                MsgBox("No record selected")
            End If

            ' tmrCamera is a one-shot restart: its tick starts the camera and switches itself off.
            ' It is enabled even when no record was selected.
            tmrCamera.Enabled = True

        Catch ex As Exception
            MsgBox("Error taking picture:  " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Restarts reading from the RFID Reader
    ''' </summary>
    Private Sub btnRestartReader_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestartReader.Click

        Try
            SysMgr.EnableRFIDReader()
            ' The detail fields are cleared and locked once the reader is back on.
            ClearDetailFields()
            DisableDetails()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub txtDescription_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDescription.GotFocus
        Me.txtDescription.BackColor = Color.AliceBlue
    End Sub

    Private Sub txtDescription_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDescription.LostFocus
        Me.txtDescription.BackColor = Color.White
    End Sub

    Private Sub txtRemarks_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRemarks.GotFocus
        Me.txtRemarks.BackColor = Color.AliceBlue
    End Sub

    Private Sub txtRemarks_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRemarks.LostFocus
        Me.txtRemarks.BackColor = Color.White
    End Sub


    ''' <summary>
    ''' This will perform the same action as the CheckOut Button, but it won't allow changing the 
    ''' Dispo or any of the other settings... it will just register the checkout of hte selected item
    ''' in the CheckInOut list control.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnManualCheckOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnManualCheckOut.Click
        Try
            If Me.lvCheckInOut.SelectedItems.Count = 0 Then
                ShowNotification("No Record", "A record must be selected to proceed", ToolTipIcon.Warning)
                Return
            ElseIf Me.lvCheckInOut.SelectedItems(0) Is Nothing Then
                ShowNotification("No Record", "A record must be selected to proceed", ToolTipIcon.Warning)
                Return
            End If

            Dim ToolToCheckOut As ToolRecord = CType(Me.lvCheckInOut.SelectedItems(0).Tag, ToolRecord)
            ' The machine-vision checkout needs both IDs to start with "MV" in any case and
            ' UseMachineVision on. The quantity handling below still runs afterwards.
            If ToolToCheckOut.ToolId.ToUpper().StartsWith("MV") And ToolToCheckOut.TagID.ToUpper().StartsWith("MV") AndAlso My.Settings.UseMachineVision Then
                ManualMVCheckOut(ToolToCheckOut)
            End If
            If ToolToCheckOut.Quantity > 1 Then
                Dim answer As Integer

                ' The reader is off while the InputBox waits. A blank, cancelled or non-numeric
                ' entry makes CInt throw, as more than are checked in does; the Catch shows the
                ' error and turns the reader on again, and the quantity stays as it was.
                Me.SysMgr.DisableRFIDReader()
                answer = CInt(InputBox("There were " & ToolToCheckOut.Quantity.ToString & " items checked in for this record.  Enter how many are being checked out", "Quantity Checked Out"))
                If answer < 0 OrElse answer > ToolToCheckOut.Quantity Then Throw New Exception("There were only " & ToolToCheckOut.Quantity.ToString & " items checked in")

                ' With 5 checked in and 2 entered, the record and the column at SubItems(2) show
                ' 3.
                ToolToCheckOut.Quantity = ToolToCheckOut.Quantity - answer
                Me.lvCheckInOut.SelectedItems(0).Tag = ToolToCheckOut
                Me.lvCheckInOut.SelectedItems(0).SubItems(2).Text = ToolToCheckOut.Quantity.ToString

                Me.SysMgr.EnableRFIDReader()
            ElseIf ToolToCheckOut.Quantity = 1 Then
                ToolToCheckOut.Quantity = 0
                Me.lvCheckInOut.SelectedItems(0).Tag = ToolToCheckOut
                Me.lvCheckInOut.SelectedItems(0).SubItems(2).Text = ToolToCheckOut.Quantity.ToString

            End If


            Me.lvCheckInOut.SelectedItems(0).BackColor = Color.LightGreen
        Catch ex As Exception
            MsgBox("Error during manual checkout:  " & ex.Message)
            Me.SysMgr.EnableRFIDReader()
        End Try
    End Sub

    Private Sub EnableDetails()
        Me.gbDetails.Enabled = True
    End Sub


    ''' <summary>
    ''' Disables all items in the Details Section
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DisableDetails()
        Me.gbDetails.Enabled = False
        ' The photo panel stays usable while the details are locked, so photos can still be
        ' browsed.
        Me.pnlPic.Enabled = True
        Me.btnManualCheckOut.Visible = False
    End Sub

    Private Sub tmrLastID_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrLastID.Tick
        Me.tsslMessage.Text = ""
    End Sub


    Private Sub btnNextPhoto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNextPhoto.Click
        Dim iCount As Integer = 0
        Dim PhotoFilePaths As New List(Of String)
        Try

            PhotoFilePaths = CType(Me.picTool.Tag, List(Of String))
            If PhotoFilePaths Is Nothing Then
                Return
            ElseIf PhotoFilePaths.Count < 2 Then
                Return
            Else
                ' iCount ends one past the index of the photo shown, which is the index of the
                ' next one. With 3 paths and the second shown, iCount is 2 and the third is
                ' loaded. If the shown path is not in the list, iCount equals Count and the check
                ' below returns.
                For Each sFilePath As String In PhotoFilePaths
                    If Me.picTool.ImageLocation = sFilePath Then
                        iCount += 1
                        Exit For
                    Else
                        iCount += 1
                    End If
                Next
                ' Returns on the last photo, so stepping forward does not wrap to the first.
                If iCount > PhotoFilePaths.Count - 1 Then
                    Return
                End If
                VideoCam.Stop()
                tmrCamera.Enabled = True
                Me.picTool.ImageLocation = PhotoFilePaths.Item(iCount)
            End If

        Catch ex As Exception
            ' Toggling Enabled restarts the interval, so the status message gets a full period
            ' before tmrLastID_Tick clears it.
            tmrLastID.Enabled = False
            tmrLastID.Enabled = True
            ShowNotification("Error", ex.Message, ToolTipIcon.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Steps back one photo in the list kept in picTool.Tag. iCount counts the entries before the
    ''' one shown and then drops by one, so showing index 2 of 3 gives 1. On the first photo iCount
    ''' ends at -1 and Item throws; the empty Catch swallows it, as it does when Tag holds no list.
    ''' By then the camera has already been stopped and tmrCamera enabled.
    ''' </summary>
    Private Sub btnPreviousPhoto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreviousPhoto.Click
        Dim iCount As Integer = 0
        Dim PhotoFilePaths As New List(Of String)
        Try

            PhotoFilePaths = CType(Me.picTool.Tag, List(Of String))
            If PhotoFilePaths.Count < 2 Then
                Return
            Else
                For Each sFilePath As String In PhotoFilePaths
                    If Me.picTool.ImageLocation = sFilePath Then
                        iCount -= 1
                        Exit For
                    Else
                        iCount += 1
                    End If
                Next
                VideoCam.Stop()
                tmrCamera.Enabled = True
                Me.picTool.ImageLocation = PhotoFilePaths.Item(iCount)
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Menu Handlers"
    ''' <summary>
    ''' Handles the tasks when the user selects 'Settings' from the menu
    ''' </summary>
    Private Sub SettingsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingsToolStripMenuItem.Click
        Dim frmSetup As New frmSetup

        Try
            frmSetup.ShowDialog()

            ' Runs whether the dialog was accepted or cancelled, since its result is not checked.
            StartUpSystem()

        Catch ex As Exception
            tmrLastID.Enabled = False
            tmrLastID.Enabled = True
            Me.tsslMessage.Text = ex.Message
            ShowNotification("Error", ex.Message, ToolTipIcon.Error)
        End Try
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        End
    End Sub

    ''' <summary>
    ''' Sets it up so that the next tag that comes up will be used to initialize that 
    ''' tag with the tool information, zone information, and work area information
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TagInitializationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TagInitializationToolStripMenuItem.Click
        ' The list and detail fields are cleared before the reader is switched on.
        CurrentState = Globals.AppState.InitializeTags
        LastTagID = 0
        Me.pnlCheckInOut.Show()
        SetCheckInOutPanel()

        Me.SysMgr.EnableRFIDReader()

    End Sub

    Private Sub SetCheckInOutPanel()
        Try
            Me.pnlCheckInOut.Visible = True
            Me.pnlCheckInOut.Location = New Point(46, 96)

            Me.lblWorkGroupCheckInOut.Text = CurrentWorkGroup
            Me.lblTagID.Text = ""

            Me.btnCheckInTools.Enabled = False
            Me.btnCheckOutTools.Enabled = False

            Me.txtSerialNumber.Text = ""

            Me.lvCheckInOut.Items.Clear()
            ClearDetailFields()
            DisableDetails()
            ' The camera starts here only when UseCamera is set. The links below start and stop it
            ' on request.
            If My.Settings.UseCamera Then
                VideoCam.Start()
            End If
            ' DecommissionTags and IDLE match no Case, so the controls keep their visibility from
            ' the last mode. CheckOut keeps whatever worker name was shown before.
            Select Case CurrentState
                Case Globals.AppState.CheckIn
                    Me.btnCheckInTools.Enabled = False
                    Me.btnCheckOutTools.Enabled = False

                    Me.pnlCheckInOut.BackColor = Color.LavenderBlush
                    Me.btnManualCheckOut.Visible = False
                    Me.chkInspected.Visible = True
                    Me.chkLanyard.Visible = True
                    Me.lblQuantityCheckedIn.Visible = True
                    Me.txtQuantityCheckedIn.Visible = True
                    Me.rbDispo1.Visible = True
                    Me.rbDispo2.Visible = True
                    ' Only check-in shows the worker. Tag initialization blanks the name and
                    ' check-out leaves it.
                    Me.lblWorkerName.Text = CurrentUserCheckingInOut.ToString
                Case Globals.AppState.CheckOut
                    Me.pnlCheckInOut.BackColor = Color.Honeydew
                    Me.chkInspected.Visible = True
                    Me.chkLanyard.Visible = True
                    Me.lblQuantityCheckedIn.Visible = True
                    Me.txtQuantityCheckedIn.Visible = True
                    Me.rbDispo1.Visible = True
                    Me.rbDispo2.Visible = True
                Case Globals.AppState.InitializeTags
                    Me.chkInspected.Visible = True
                    Me.chkLanyard.Visible = True
                    Me.lblQuantityCheckedIn.Visible = True
                    Me.txtQuantityCheckedIn.Visible = True
                    Me.rbDispo1.Visible = False
                    Me.rbDispo2.Visible = False
                    Me.pnlCheckInOut.BackColor = Color.BlanchedAlmond
                    Me.lblWorkGroupCheckInOut.Text = "Tag Initialization"
                    Me.lblWorkerName.Text = ""
            End Select

            If My.Settings.UseMachineVision = True Then
                Me.btnImageItem.Enabled = True
            Else
                Me.btnImageItem.Enabled = False
            End If

        Catch ex As Exception
            tmrLastID.Enabled = False
            tmrLastID.Enabled = True
            Me.tsslMessage.Text = getFullErrorMessage(ex)
            ShowNotification("Error", getFullErrorMessage(ex), ToolTipIcon.Error)
        End Try
    End Sub

    Private Sub EditRemarksToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditRemarksToolStripMenuItem.Click
        Dim frmRem As frmEditRemarks
        Try
            frmRem = New frmEditRemarks
            frmRem.ShowDialog()
            ' Reloaded after the dialog so the remark picker lists the edits.
            Globals.AllRemarks = DBMgr.GetAllRemarks()
        Catch ex As Exception
            MsgBox(getFullErrorMessage(ex))
        End Try
    End Sub
    Private Sub ClearHistoryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearHistoryToolStripMenuItem.Click
    End Sub
    Private Sub DeleteHistory()

    End Sub
    Private Sub DeleteItemFromCheckInOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteItemFromCheckInOut.Click
        Dim AlertString As String = ""
        Dim Answer As MsgBoxResult
        Try
            ' Removal is limited to check-in mode.
            If CurrentState = AppState.CheckIn Then
                If Me.lvCheckInOut.SelectedItems.Count = 0 Then
                    MsgBox("You must select something first")
                Else
                    Dim itm As ToolRecord
                    itm = DirectCast(Me.lvCheckInOut.SelectedItems(0).Tag, ToolRecord)

                    AlertString = "This will remove:  '" & itm.Description & "' from the list of items.  Continue?"
                    Answer = MsgBox(AlertString, MsgBoxStyle.YesNo, "Remove Item")

                    If Answer = MsgBoxResult.Yes Then
                        ' Only the list row goes. No DBMgr call is made here.
                        Me.lvCheckInOut.SelectedItems(0).Remove()
                    End If
                End If
            Else
                MsgBox("Items can only be deleted when in Check-In mode")
            End If
        Catch ex As Exception
            MsgBox(getFullErrorMessage(ex))
        End Try

    End Sub
#End Region

    Private Sub llStartVideo_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llStartVideo.LinkClicked
        Try
            If VideoCam IsNot Nothing Then
                VideoCam.Start()
            Else
                MsgBox("Can't start Camera.  Make sure you have selected the option to use a camera")
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub llStopVideo_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llStopVideo.LinkClicked
        Try

            If VideoCam IsNot Nothing Then
                VideoCam.Stop()
            Else
                MsgBox("Can't stop Camera.  Make sure you have selected the option to use a camera")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub tmrCamera_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrCamera.Tick
        Try
            ' Start comes before Enabled = False. If Start throws, the timer stays on and tries
            ' again on the next tick.
            VideoCam.Start()
            tmrCamera.Enabled = False
        Catch ex As Exception

        End Try
    End Sub

    Private Sub EditWorkGroupsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditWorkGroupsToolStripMenuItem.Click
        Dim frmWorkGroups As frmEditWorkGroups
        Try
            frmWorkGroups = New frmEditWorkGroups
            frmWorkGroups.ShowDialog()

            SetWorkGroups()
            LoadWorkGroupRecords(Globals.CurrentWorkGroup)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnSelectRemark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectRemark.Click
        Dim sRem As String
        ' The remark list opens over the button and is refilled from Globals.AllRemarks each time.
        ' Losing focus or picking an entry hides it again.
        Me.lstRemarks.Location = Me.btnSelectRemark.Location
        Me.lstRemarks.Size = New Size(300, 120)
        Me.lstRemarks.Visible = True
        Me.lstRemarks.BringToFront()

        Me.lstRemarks.Items.Clear()
        For Each sRem In Globals.AllRemarks
            Me.lstRemarks.Items.Add(sRem)
        Next
    End Sub

    Private Sub lstRemarks_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstRemarks.LostFocus
        Me.lstRemarks.Visible = False

    End Sub

    Private Sub lstRemarks_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstRemarks.SelectedIndexChanged
        ' Refilling the list clears its selection, which is no pick.
        If Me.lstRemarks.SelectedItems.Count = 0 Then Exit Sub
        Me.txtRemarks.Text = Me.lstRemarks.SelectedItems(0).ToString()
        Me.lstRemarks.Visible = False
    End Sub

    Private Sub SignInToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SignInToolStripMenuItem1.Click
        Dim Emp As EmployeeRecord
        Try
            ' While the badge scan runs, tag reads are looked up as employees, as at start-up.
            Globals.CurrentState = Globals.AppState.EmployeeBadge
            Emp = ScanBadge(True, "")
            Globals.CurrentState = Globals.AppState.IDLE

            ' A badge with no name signs nobody in, as at start-up.
            If Emp IsNot Nothing AndAlso Not (Emp.FirstName = "" And Emp.LastName = "") Then

                DBMgr.InsertUserLogin(Emp, "I")
                If Globals.CurrentUsers Is Nothing Then
                    Globals.CurrentUsers = New List(Of EmployeeRecord)
                End If
                ' The list is not checked first, so signing in twice adds the same employee twice.
                Globals.CurrentUsers.Add(Emp)
            End If


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub SignOutToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SignOutToolStripMenuItem1.Click
        Dim Emp As EmployeeRecord
        Try

            Globals.CurrentState = Globals.AppState.EmployeeBadge
            Emp = ScanBadge(True, "")
            Globals.CurrentState = Globals.AppState.IDLE

            If Emp IsNot Nothing Then

                DBMgr.InsertUserLogin(Emp, "O")
                If Globals.CurrentUsers Is Nothing Then
                    Globals.CurrentUsers = New List(Of EmployeeRecord)
                End If
                ' List.Remove leaves the list as it is when no matching entry is found. The
                ' sign-out row has already been written.
                Globals.CurrentUsers.Remove(Emp)
            End If


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub DecommissionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DecommissionToolStripMenuItem.Click
        Try
            CurrentState = AppState.DecommissionTags
            ' Set back to 0 each time a tag-reading mode starts.
            LastTagID = 0
            Me.SysMgr.EnableRFIDReader()

            Me.tmrLastID.Enabled = False
            Me.tmrLastID.Enabled = True
            Me.tsslMessage.Text = "Looking for tag to decommission"
            ShowNotification("Searching", "Looking for tag to decommission", ToolTipIcon.Info)

            CancelDecommission = New frmCancelDecommission
            CancelDecommission.StartPosition = FormStartPosition.CenterParent
            ' ShowDialog blocks here, so the reader stays on in DecommissionTags for as long as
            ' the dialog is open. Closing it turns the reader off and returns to IDLE.
            CancelDecommission.ShowDialog()
            Me.SysMgr.DisableRFIDReader()
            CurrentState = AppState.IDLE

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub EditZonesMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditZonesMenuItem.Click
        Dim frm As New frmEditZone

        frm.ShowDialog()
        frm.Close()

    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        ' RunWorkerAsync throws InvalidOperationException if the worker is still busy from an
        ' earlier click, and nothing here catches it.
        Me.bwSplashy.RunWorkerAsync()
    End Sub

    Private Sub llDeletePicture_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llDeletePicture.LinkClicked
        Try
            Dim sPhotoName As String
            Dim Path As String = Me.picTool.ImageLocation
            sPhotoName = System.IO.Path.GetFileName(Path)
            If Path <> "" Then
                ' Only the file name is passed, not the full path. The shown image and the
                ' picTool.Tag list are not changed here, and any exception is swallowed.
                If DBMgr.DeletePhoto(sPhotoName) Then
                    ShowNotification("Deleted", "Photo has been deleted", ToolTipIcon.Info)
                Else
                    ShowNotification("Error", "Error deleting photo", ToolTipIcon.Error)

                End If
            Else
                Me.tsslMessage.Text = "Nothing to delete"
                ShowNotification("??", "Nothing to delete", ToolTipIcon.Info)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub NukeAllToolsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NukeAllToolsToolStripMenuItem.Click
        ' Every tool goes, so only a Yes to the prompt deletes them.
        If MsgBox("Are you sure you want to delete every tool and its photos?", MsgBoxStyle.YesNo, "Nuke All Tools") = MsgBoxResult.Yes Then
            DBMgr.DeleteEverythingForTools()
        End If

    End Sub

End Class
