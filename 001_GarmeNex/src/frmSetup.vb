''' <summary>
''' Edits the settings the program reads at start-up and saves them. The callers run StartUpSystem
''' or test the connection string again once the form closes. Settings the program writes for
''' itself (LastZone, BackUpLocation, the report dates) are not shown here.
''' </summary>
Public Class frmSetup

    Private Sub frmSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtSQLConnectionString.Text = My.Settings.SQLConnectionString
        txtDBName.Text = My.Settings.DBName

        txtCartID.Text = My.Settings.CartID
        ' The badge type is read in any case, so the stored value is matched in upper case.
        cboEmployeeIDType.Text = My.Settings.EmployeeIDType.ToUpper
        txtCompanyLogoPath.Text = My.Settings.CompanyLogoPath
        chkUseWorkPackage.Checked = My.Settings.UseWorkPackage
        chkDemoMode.Checked = My.Settings.DemoMode

        txtMessageTimeOutSeconds.Text = My.Settings.MessageTimeOutSeconds.ToString
        txtPhotoTimeOutSeconds.Text = My.Settings.PhotoTimeOutSeconds.ToString

        cboReaderType.Text = My.Settings.ReaderType
        txtL400IPAddress.Text = My.Settings.L400IPAddress
        chkL400UseUSB.Checked = My.Settings.L400UseUSB
        txtL400Antennas.Text = My.Settings.L400Antennas.ToString
        txtAntenna1Power.Text = My.Settings.Antenna1Power.ToString
        txtAntenna2Power.Text = My.Settings.Antenna2Power.ToString

        chkUseCamera.Checked = My.Settings.UseCamera
        txtPhotoStorageLocation.Text = My.Settings.PhotoStorageLocation
        txtCE_DB_Location.Text = My.Settings.CE_DB_Location
        txtToolFilePath.Text = My.Settings.ToolFilePath
        txtToolFileName.Text = My.Settings.ToolFileName

        chkUseMachineVision.Checked = My.Settings.UseMachineVision
        txtNMVURL.Text = My.Settings.NMVURL
        txtNMVUID.Text = My.Settings.NMVUID
        txtNMVPW.Text = My.Settings.NMVPW
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            My.Settings.SQLConnectionString = txtSQLConnectionString.Text
            My.Settings.DBName = txtDBName.Text

            My.Settings.CartID = txtCartID.Text
            My.Settings.EmployeeIDType = cboEmployeeIDType.Text
            My.Settings.CompanyLogoPath = txtCompanyLogoPath.Text
            My.Settings.UseWorkPackage = chkUseWorkPackage.Checked
            My.Settings.DemoMode = chkDemoMode.Checked

            ' Numbers are converted as they are stored; text that is not a number stops the save.
            My.Settings.MessageTimeOutSeconds = txtMessageTimeOutSeconds.Text
            My.Settings.PhotoTimeOutSeconds = txtPhotoTimeOutSeconds.Text

            My.Settings.ReaderType = cboReaderType.Text
            My.Settings.L400IPAddress = txtL400IPAddress.Text
            My.Settings.L400UseUSB = chkL400UseUSB.Checked
            My.Settings.L400Antennas = txtL400Antennas.Text
            My.Settings.Antenna1Power = txtAntenna1Power.Text
            My.Settings.Antenna2Power = txtAntenna2Power.Text

            My.Settings.UseCamera = chkUseCamera.Checked
            My.Settings.PhotoStorageLocation = txtPhotoStorageLocation.Text
            My.Settings.CE_DB_Location = txtCE_DB_Location.Text
            My.Settings.ToolFilePath = txtToolFilePath.Text
            My.Settings.ToolFileName = txtToolFileName.Text

            My.Settings.UseMachineVision = chkUseMachineVision.Checked
            My.Settings.NMVURL = txtNMVURL.Text
            My.Settings.NMVUID = txtNMVUID.Text
            My.Settings.NMVPW = txtNMVPW.Text

            My.Settings.Save()
            Me.Close()
        Catch ex As Exception
            ' Values already assigned above are put back to the saved ones.
            My.Settings.Reload()
            MsgBox(Utilities.getFullErrorMessage(ex))
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The three handheld and tool-file tasks run with the saved settings, not with unsaved edits
    ''' in this window. The sync and the tool load run inside their window's Load and close it.
    ''' </summary>
    Private Sub btnSyncHandHeld_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSyncHandHeld.Click
        Dim frmSynch As New frmSynchHandHeld
        frmSynch.ShowDialog()
    End Sub

    Private Sub btnLoadToolTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadToolTable.Click
        Dim frmLoad As New frmLoadToolTable
        frmLoad.ShowDialog()
    End Sub

    Private Sub btnViewLogs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewLogs.Click
        Dim frmLogs As New frmViewLogs
        frmLogs.Show()
    End Sub

End Class
