' Declares the designer-side members of the main window: its controls, timers and background
' worker, plus fields for two RFID reader controllers, a scan-flasher colour cycle, the last tag
' number and several secondary forms for photos, badge waiting and decommission cancelling. The
' controls are WithEvents fields, so handler methods elsewhere in the partial class can bind
' through Handles clauses. Dispose releases the component container and then always hands off to
' the base form. New runs InitializeComponent when the form is constructed.
Option Explicit On

Imports System.Threading
Imports RenleTro.FTDI
Imports RenleTro.RFID.DalmeLix


Imports System.Drawing.Imaging
Imports System.Data.OleDb

Imports System
Imports System.Diagnostics
Imports System.Runtime.InteropServices


Imports System.Data.DataTable
Imports RenleTro
Imports System.Data.Linq

Imports RenleTro.RFID.NXP

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes sure MyBase.Dispose still runs if disposing the component
        ' container throws, so the form itself is released either way.
        Try
            ' Components are only released on an explicit dispose (disposing True), not on a
            ' finalizer pass; the Nothing check covers a form whose container was never created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control is declared WithEvents, so a method with a Handles clause for it follows
    ''' whichever instance is currently assigned; assigning a new object moves the handlers to it,
    ''' and while the field is Nothing no events are wired.
    ''' </summary>
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslReaderStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblTagID As System.Windows.Forms.Label
    ''' <summary>
    ''' Windows Forms timers raise Tick on the UI thread and only while Enabled, so their handlers
    ''' can touch controls directly.
    ''' </summary>
    Friend WithEvents tmrScanFlasher As System.Windows.Forms.Timer
    Friend WithEvents lblCartId As System.Windows.Forms.Label
    Friend WithEvents lblZone As System.Windows.Forms.Label
    Friend WithEvents lblCartIdValue As System.Windows.Forms.Label
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblZoneValue As System.Windows.Forms.Label
    Friend WithEvents lblTime As System.Windows.Forms.Label
    Friend WithEvents picLogo As System.Windows.Forms.PictureBox
    Friend WithEvents CheckInOutImageList As System.Windows.Forms.ImageList
    Friend WithEvents btnCheckInTools As System.Windows.Forms.Button
    Friend WithEvents btnCheckOutTools As System.Windows.Forms.Button
    Friend WithEvents tcMain As System.Windows.Forms.TabControl
    Friend WithEvents tpTemplate As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents tmrClockUpdate As System.Windows.Forms.Timer
    ''' <summary>
    ''' A BackgroundWorker runs DoWork off the UI thread; handlers that touch controls must do so
    ''' from ProgressChanged or RunWorkerCompleted rather than from DoWork.
    ''' </summary>
    Friend WithEvents bwSplashy As System.ComponentModel.BackgroundWorker
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents pnlCheckInOut As System.Windows.Forms.Panel
    Friend WithEvents btnSaveAll As System.Windows.Forms.Button
    Friend WithEvents btnCancelCheckInOut As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblPictureTotal As System.Windows.Forms.Label
    Friend WithEvents btnTakePicture As System.Windows.Forms.Button
    Friend WithEvents txtRemarks As System.Windows.Forms.TextBox
    Friend WithEvents lvCheckInOut As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblWorkGroupCheckInOut As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents gbDetails As System.Windows.Forms.GroupBox
    Friend WithEvents picTool As System.Windows.Forms.PictureBox
    Friend WithEvents txtQuantityCheckedIn As System.Windows.Forms.TextBox
    Friend WithEvents lblQuantityCheckedIn As System.Windows.Forms.Label
    Friend WithEvents lblDescr As System.Windows.Forms.Label
    Friend WithEvents chkLanyard As System.Windows.Forms.CheckBox
    Friend WithEvents chkInspected As System.Windows.Forms.CheckBox
    Friend WithEvents rbDispo2 As System.Windows.Forms.RadioButton
    Friend WithEvents rbDispo1 As System.Windows.Forms.RadioButton
    Friend WithEvents btnSelectRemark As System.Windows.Forms.Button
    Friend WithEvents llChangeWorkGroup As System.Windows.Forms.LinkLabel
    Friend WithEvents btnAddNewItem As System.Windows.Forms.Button
    Friend WithEvents chkItemNotTagged As System.Windows.Forms.CheckBox
    Friend WithEvents pnlPic As System.Windows.Forms.Panel
    Friend WithEvents btnSaveItem As System.Windows.Forms.Button
    Friend WithEvents btnCancelDetails As System.Windows.Forms.Button
    Friend WithEvents btnPreviousPhoto As System.Windows.Forms.Button
    Friend WithEvents btnNextPhoto As System.Windows.Forms.Button
    Friend WithEvents btnRestartReader As System.Windows.Forms.Button
    Friend WithEvents ColumnHeader15 As System.Windows.Forms.ColumnHeader
    Friend WithEvents NukeAllToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmrStartUp As System.Windows.Forms.Timer
    Friend WithEvents NotifyInfo As System.Windows.Forms.NotifyIcon
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents btnImageItem As System.Windows.Forms.Button
    Friend WithEvents SyncHandheldToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents picUserPhoto As System.Windows.Forms.PictureBox
    Friend WithEvents btnViewAllWorkGroups As System.Windows.Forms.Button
    Friend WithEvents btnViewSpecificWorkGroup As System.Windows.Forms.Button
    Friend WithEvents TimeInZoneByEmployeeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimeInZoneByWorkGroupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BackupSystemToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents UsersGuideToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VideoTutorialsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmrClosePhoto As System.Windows.Forms.Timer


    ''' <summary>
    ''' Declared with Dim at class level, so it is Private like the fields below and starts as
    ''' Nothing.
    ''' </summary>
    Dim SysMgr As SystemManager

    ''' <summary>
    ''' Both reader controllers start as Nothing; any code that calls into them has to check for
    ''' Nothing until an instance is assigned.
    ''' </summary>
    Private mL400Ctrl As L400Controller = Nothing
    Private mS002Ctrl As S002Controller = Nothing

    'Scanning... flasher
    Private mScanFlashState As Integer = 0
    ''' <summary>
    ''' Two alternating colours for the scanning indicator. If mScanFlashState indexes this array it
    ''' must stay at 0 or 1, for example toggling 0 to 1 and back to 0; a value of 2 would throw
    ''' IndexOutOfRangeException.
    ''' </summary>
    Private mScanFlashColors() As Color = New Color() {Color.LimeGreen, Color.LightGreen}

    ''' <summary>
    ''' Dim at class level makes this Private; it starts False.
    ''' </summary>
    Dim booIsClosing As Boolean = False



    ''' <summary>
    ''' frmBigShot and PhotoEnlarge share the same form type but are separate fields, so two
    ''' large-photo windows can be tracked independently; both start as Nothing.
    ''' </summary>
    Private frmBigShot As frmShowPhotoLarge
    ''' <summary>
    ''' ULong holds an unsigned 64-bit tag number, so any value from 0 to 18,446,744,073,709,551,615
    ''' fits without overflow; it starts at 0, which is also what an unset field reads as.
    ''' </summary>
    Private LastTagID As ULong

    ''' <summary>
    ''' Starts as Nothing; code that shows or closes this form needs to handle the case where no
    ''' instance exists yet.
    ''' </summary>
    Private WaitForBadge As frmWaitForBadgeTag


    Private PhotoEnlarge As frmShowPhotoLarge
    Private lvMainView As ListView
    Private CancelDecommission As frmCancelDecommission

    ''' <summary>
    ''' Public constructor; InitializeComponent runs first, so any setup that relies on the controls
    ''' it assigns belongs after that call, not before it.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
