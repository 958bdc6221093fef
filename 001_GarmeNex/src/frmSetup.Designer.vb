<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetup
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grpDatabase = New System.Windows.Forms.GroupBox()
        Me.lblSQLConnectionString = New System.Windows.Forms.Label()
        Me.txtSQLConnectionString = New System.Windows.Forms.TextBox()
        Me.lblDBName = New System.Windows.Forms.Label()
        Me.txtDBName = New System.Windows.Forms.TextBox()
        Me.grpStation = New System.Windows.Forms.GroupBox()
        Me.lblCartID = New System.Windows.Forms.Label()
        Me.txtCartID = New System.Windows.Forms.TextBox()
        Me.lblEmployeeIDType = New System.Windows.Forms.Label()
        Me.cboEmployeeIDType = New System.Windows.Forms.ComboBox()
        Me.lblCompanyLogoPath = New System.Windows.Forms.Label()
        Me.txtCompanyLogoPath = New System.Windows.Forms.TextBox()
        Me.chkUseWorkPackage = New System.Windows.Forms.CheckBox()
        Me.chkDemoMode = New System.Windows.Forms.CheckBox()
        Me.grpTimeouts = New System.Windows.Forms.GroupBox()
        Me.lblMessageTimeOutSeconds = New System.Windows.Forms.Label()
        Me.txtMessageTimeOutSeconds = New System.Windows.Forms.TextBox()
        Me.lblPhotoTimeOutSeconds = New System.Windows.Forms.Label()
        Me.txtPhotoTimeOutSeconds = New System.Windows.Forms.TextBox()
        Me.grpReader = New System.Windows.Forms.GroupBox()
        Me.lblReaderType = New System.Windows.Forms.Label()
        Me.cboReaderType = New System.Windows.Forms.ComboBox()
        Me.lblL400IPAddress = New System.Windows.Forms.Label()
        Me.txtL400IPAddress = New System.Windows.Forms.TextBox()
        Me.chkL400UseUSB = New System.Windows.Forms.CheckBox()
        Me.lblL400Antennas = New System.Windows.Forms.Label()
        Me.txtL400Antennas = New System.Windows.Forms.TextBox()
        Me.lblAntenna1Power = New System.Windows.Forms.Label()
        Me.txtAntenna1Power = New System.Windows.Forms.TextBox()
        Me.lblAntenna2Power = New System.Windows.Forms.Label()
        Me.txtAntenna2Power = New System.Windows.Forms.TextBox()
        Me.grpFolders = New System.Windows.Forms.GroupBox()
        Me.chkUseCamera = New System.Windows.Forms.CheckBox()
        Me.lblPhotoStorageLocation = New System.Windows.Forms.Label()
        Me.txtPhotoStorageLocation = New System.Windows.Forms.TextBox()
        Me.lblCE_DB_Location = New System.Windows.Forms.Label()
        Me.txtCE_DB_Location = New System.Windows.Forms.TextBox()
        Me.lblToolFilePath = New System.Windows.Forms.Label()
        Me.txtToolFilePath = New System.Windows.Forms.TextBox()
        Me.lblToolFileName = New System.Windows.Forms.Label()
        Me.txtToolFileName = New System.Windows.Forms.TextBox()
        Me.grpMachineVision = New System.Windows.Forms.GroupBox()
        Me.chkUseMachineVision = New System.Windows.Forms.CheckBox()
        Me.lblNMVURL = New System.Windows.Forms.Label()
        Me.txtNMVURL = New System.Windows.Forms.TextBox()
        Me.lblNMVUID = New System.Windows.Forms.Label()
        Me.txtNMVUID = New System.Windows.Forms.TextBox()
        Me.lblNMVPW = New System.Windows.Forms.Label()
        Me.txtNMVPW = New System.Windows.Forms.TextBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnSyncHandHeld = New System.Windows.Forms.Button()
        Me.btnLoadToolTable = New System.Windows.Forms.Button()
        Me.btnViewLogs = New System.Windows.Forms.Button()
        Me.grpDatabase.SuspendLayout()
        Me.grpStation.SuspendLayout()
        Me.grpTimeouts.SuspendLayout()
        Me.grpReader.SuspendLayout()
        Me.grpFolders.SuspendLayout()
        Me.grpMachineVision.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpDatabase
        '
        Me.grpDatabase.Controls.Add(Me.lblSQLConnectionString)
        Me.grpDatabase.Controls.Add(Me.txtSQLConnectionString)
        Me.grpDatabase.Controls.Add(Me.lblDBName)
        Me.grpDatabase.Controls.Add(Me.txtDBName)
        Me.grpDatabase.Location = New System.Drawing.Point(12, 12)
        Me.grpDatabase.Name = "grpDatabase"
        Me.grpDatabase.Size = New System.Drawing.Size(372, 76)
        Me.grpDatabase.TabIndex = 0
        Me.grpDatabase.Text = "Database"
        '
        'lblSQLConnectionString
        '
        Me.lblSQLConnectionString.AutoSize = True
        Me.lblSQLConnectionString.Location = New System.Drawing.Point(8, 24)
        Me.lblSQLConnectionString.Name = "lblSQLConnectionString"
        Me.lblSQLConnectionString.Size = New System.Drawing.Size(120, 13)
        Me.lblSQLConnectionString.TabIndex = 0
        Me.lblSQLConnectionString.Text = "Connection String"
        '
        'txtSQLConnectionString
        '
        Me.txtSQLConnectionString.Location = New System.Drawing.Point(140, 20)
        Me.txtSQLConnectionString.Name = "txtSQLConnectionString"
        Me.txtSQLConnectionString.Size = New System.Drawing.Size(220, 20)
        Me.txtSQLConnectionString.TabIndex = 1
        '
        'lblDBName
        '
        Me.lblDBName.AutoSize = True
        Me.lblDBName.Location = New System.Drawing.Point(8, 50)
        Me.lblDBName.Name = "lblDBName"
        Me.lblDBName.Size = New System.Drawing.Size(120, 13)
        Me.lblDBName.TabIndex = 2
        Me.lblDBName.Text = "Database Name"
        '
        'txtDBName
        '
        Me.txtDBName.Location = New System.Drawing.Point(140, 46)
        Me.txtDBName.Name = "txtDBName"
        Me.txtDBName.Size = New System.Drawing.Size(220, 20)
        Me.txtDBName.TabIndex = 3
        '
        'grpStation
        '
        Me.grpStation.Controls.Add(Me.lblCartID)
        Me.grpStation.Controls.Add(Me.txtCartID)
        Me.grpStation.Controls.Add(Me.lblEmployeeIDType)
        Me.grpStation.Controls.Add(Me.cboEmployeeIDType)
        Me.grpStation.Controls.Add(Me.lblCompanyLogoPath)
        Me.grpStation.Controls.Add(Me.txtCompanyLogoPath)
        Me.grpStation.Controls.Add(Me.chkUseWorkPackage)
        Me.grpStation.Controls.Add(Me.chkDemoMode)
        Me.grpStation.Location = New System.Drawing.Point(12, 96)
        Me.grpStation.Name = "grpStation"
        Me.grpStation.Size = New System.Drawing.Size(372, 154)
        Me.grpStation.TabIndex = 1
        Me.grpStation.Text = "Station"
        '
        'lblCartID
        '
        Me.lblCartID.AutoSize = True
        Me.lblCartID.Location = New System.Drawing.Point(8, 24)
        Me.lblCartID.Name = "lblCartID"
        Me.lblCartID.Size = New System.Drawing.Size(120, 13)
        Me.lblCartID.TabIndex = 0
        Me.lblCartID.Text = "Location Id"
        '
        'txtCartID
        '
        Me.txtCartID.Location = New System.Drawing.Point(140, 20)
        Me.txtCartID.MaxLength = 20
        Me.txtCartID.Name = "txtCartID"
        Me.txtCartID.Size = New System.Drawing.Size(220, 20)
        Me.txtCartID.TabIndex = 1
        '
        'lblEmployeeIDType
        '
        Me.lblEmployeeIDType.AutoSize = True
        Me.lblEmployeeIDType.Location = New System.Drawing.Point(8, 50)
        Me.lblEmployeeIDType.Name = "lblEmployeeIDType"
        Me.lblEmployeeIDType.Size = New System.Drawing.Size(120, 13)
        Me.lblEmployeeIDType.TabIndex = 2
        Me.lblEmployeeIDType.Text = "Badge Type"
        '
        'cboEmployeeIDType
        '
        Me.cboEmployeeIDType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEmployeeIDType.FormattingEnabled = True
        Me.cboEmployeeIDType.Items.AddRange(New Object() {"BARCODE", "RFID", "OCR"})
        Me.cboEmployeeIDType.Location = New System.Drawing.Point(140, 46)
        Me.cboEmployeeIDType.Name = "cboEmployeeIDType"
        Me.cboEmployeeIDType.Size = New System.Drawing.Size(220, 21)
        Me.cboEmployeeIDType.TabIndex = 3
        '
        'lblCompanyLogoPath
        '
        Me.lblCompanyLogoPath.AutoSize = True
        Me.lblCompanyLogoPath.Location = New System.Drawing.Point(8, 76)
        Me.lblCompanyLogoPath.Name = "lblCompanyLogoPath"
        Me.lblCompanyLogoPath.Size = New System.Drawing.Size(120, 13)
        Me.lblCompanyLogoPath.TabIndex = 4
        Me.lblCompanyLogoPath.Text = "Company Logo File"
        '
        'txtCompanyLogoPath
        '
        Me.txtCompanyLogoPath.Location = New System.Drawing.Point(140, 72)
        Me.txtCompanyLogoPath.Name = "txtCompanyLogoPath"
        Me.txtCompanyLogoPath.Size = New System.Drawing.Size(220, 20)
        Me.txtCompanyLogoPath.TabIndex = 5
        '
        'chkUseWorkPackage
        '
        Me.chkUseWorkPackage.Location = New System.Drawing.Point(140, 100)
        Me.chkUseWorkPackage.Name = "chkUseWorkPackage"
        Me.chkUseWorkPackage.Size = New System.Drawing.Size(200, 17)
        Me.chkUseWorkPackage.TabIndex = 6
        Me.chkUseWorkPackage.Text = "Ask for Work Package at Check In"
        Me.chkUseWorkPackage.UseVisualStyleBackColor = True
        '
        'chkDemoMode
        '
        Me.chkDemoMode.Location = New System.Drawing.Point(140, 126)
        Me.chkDemoMode.Name = "chkDemoMode"
        Me.chkDemoMode.Size = New System.Drawing.Size(200, 17)
        Me.chkDemoMode.TabIndex = 7
        Me.chkDemoMode.Text = "Demo Mode"
        Me.chkDemoMode.UseVisualStyleBackColor = True
        '
        'grpTimeouts
        '
        Me.grpTimeouts.Controls.Add(Me.lblMessageTimeOutSeconds)
        Me.grpTimeouts.Controls.Add(Me.txtMessageTimeOutSeconds)
        Me.grpTimeouts.Controls.Add(Me.lblPhotoTimeOutSeconds)
        Me.grpTimeouts.Controls.Add(Me.txtPhotoTimeOutSeconds)
        Me.grpTimeouts.Location = New System.Drawing.Point(12, 258)
        Me.grpTimeouts.Name = "grpTimeouts"
        Me.grpTimeouts.Size = New System.Drawing.Size(372, 76)
        Me.grpTimeouts.TabIndex = 2
        Me.grpTimeouts.Text = "Timeouts"
        '
        'lblMessageTimeOutSeconds
        '
        Me.lblMessageTimeOutSeconds.AutoSize = True
        Me.lblMessageTimeOutSeconds.Location = New System.Drawing.Point(8, 24)
        Me.lblMessageTimeOutSeconds.Name = "lblMessageTimeOutSeconds"
        Me.lblMessageTimeOutSeconds.Size = New System.Drawing.Size(120, 13)
        Me.lblMessageTimeOutSeconds.TabIndex = 0
        Me.lblMessageTimeOutSeconds.Text = "Message (seconds)"
        '
        'txtMessageTimeOutSeconds
        '
        Me.txtMessageTimeOutSeconds.Location = New System.Drawing.Point(140, 20)
        Me.txtMessageTimeOutSeconds.Name = "txtMessageTimeOutSeconds"
        Me.txtMessageTimeOutSeconds.Size = New System.Drawing.Size(220, 20)
        Me.txtMessageTimeOutSeconds.TabIndex = 1
        '
        'lblPhotoTimeOutSeconds
        '
        Me.lblPhotoTimeOutSeconds.AutoSize = True
        Me.lblPhotoTimeOutSeconds.Location = New System.Drawing.Point(8, 50)
        Me.lblPhotoTimeOutSeconds.Name = "lblPhotoTimeOutSeconds"
        Me.lblPhotoTimeOutSeconds.Size = New System.Drawing.Size(120, 13)
        Me.lblPhotoTimeOutSeconds.TabIndex = 2
        Me.lblPhotoTimeOutSeconds.Text = "Photo (seconds)"
        '
        'txtPhotoTimeOutSeconds
        '
        Me.txtPhotoTimeOutSeconds.Location = New System.Drawing.Point(140, 46)
        Me.txtPhotoTimeOutSeconds.Name = "txtPhotoTimeOutSeconds"
        Me.txtPhotoTimeOutSeconds.Size = New System.Drawing.Size(220, 20)
        Me.txtPhotoTimeOutSeconds.TabIndex = 3
        '
        'grpReader
        '
        Me.grpReader.Controls.Add(Me.lblReaderType)
        Me.grpReader.Controls.Add(Me.cboReaderType)
        Me.grpReader.Controls.Add(Me.lblL400IPAddress)
        Me.grpReader.Controls.Add(Me.txtL400IPAddress)
        Me.grpReader.Controls.Add(Me.chkL400UseUSB)
        Me.grpReader.Controls.Add(Me.lblL400Antennas)
        Me.grpReader.Controls.Add(Me.txtL400Antennas)
        Me.grpReader.Controls.Add(Me.lblAntenna1Power)
        Me.grpReader.Controls.Add(Me.txtAntenna1Power)
        Me.grpReader.Controls.Add(Me.lblAntenna2Power)
        Me.grpReader.Controls.Add(Me.txtAntenna2Power)
        Me.grpReader.Location = New System.Drawing.Point(396, 12)
        Me.grpReader.Name = "grpReader"
        Me.grpReader.Size = New System.Drawing.Size(372, 180)
        Me.grpReader.TabIndex = 3
        Me.grpReader.Text = "RFID Reader"
        '
        'lblReaderType
        '
        Me.lblReaderType.AutoSize = True
        Me.lblReaderType.Location = New System.Drawing.Point(8, 24)
        Me.lblReaderType.Name = "lblReaderType"
        Me.lblReaderType.Size = New System.Drawing.Size(120, 13)
        Me.lblReaderType.TabIndex = 0
        Me.lblReaderType.Text = "Reader Type"
        '
        'cboReaderType
        '
        Me.cboReaderType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboReaderType.FormattingEnabled = True
        Me.cboReaderType.Items.AddRange(New Object() {"S002", "L400"})
        Me.cboReaderType.Location = New System.Drawing.Point(140, 20)
        Me.cboReaderType.Name = "cboReaderType"
        Me.cboReaderType.Size = New System.Drawing.Size(220, 21)
        Me.cboReaderType.TabIndex = 1
        '
        'lblL400IPAddress
        '
        Me.lblL400IPAddress.AutoSize = True
        Me.lblL400IPAddress.Location = New System.Drawing.Point(8, 50)
        Me.lblL400IPAddress.Name = "lblL400IPAddress"
        Me.lblL400IPAddress.Size = New System.Drawing.Size(120, 13)
        Me.lblL400IPAddress.TabIndex = 2
        Me.lblL400IPAddress.Text = "L400 IP Address"
        '
        'txtL400IPAddress
        '
        Me.txtL400IPAddress.Location = New System.Drawing.Point(140, 46)
        Me.txtL400IPAddress.Name = "txtL400IPAddress"
        Me.txtL400IPAddress.Size = New System.Drawing.Size(220, 20)
        Me.txtL400IPAddress.TabIndex = 3
        '
        'chkL400UseUSB
        '
        Me.chkL400UseUSB.Location = New System.Drawing.Point(140, 74)
        Me.chkL400UseUSB.Name = "chkL400UseUSB"
        Me.chkL400UseUSB.Size = New System.Drawing.Size(200, 17)
        Me.chkL400UseUSB.TabIndex = 4
        Me.chkL400UseUSB.Text = "L400 on USB"
        Me.chkL400UseUSB.UseVisualStyleBackColor = True
        '
        'lblL400Antennas
        '
        Me.lblL400Antennas.AutoSize = True
        Me.lblL400Antennas.Location = New System.Drawing.Point(8, 102)
        Me.lblL400Antennas.Name = "lblL400Antennas"
        Me.lblL400Antennas.Size = New System.Drawing.Size(120, 13)
        Me.lblL400Antennas.TabIndex = 5
        Me.lblL400Antennas.Text = "L400 Antennas"
        '
        'txtL400Antennas
        '
        Me.txtL400Antennas.Location = New System.Drawing.Point(140, 98)
        Me.txtL400Antennas.Name = "txtL400Antennas"
        Me.txtL400Antennas.Size = New System.Drawing.Size(220, 20)
        Me.txtL400Antennas.TabIndex = 6
        '
        'lblAntenna1Power
        '
        Me.lblAntenna1Power.AutoSize = True
        Me.lblAntenna1Power.Location = New System.Drawing.Point(8, 128)
        Me.lblAntenna1Power.Name = "lblAntenna1Power"
        Me.lblAntenna1Power.Size = New System.Drawing.Size(120, 13)
        Me.lblAntenna1Power.TabIndex = 7
        Me.lblAntenna1Power.Text = "Antenna 1 Power (mW)"
        '
        'txtAntenna1Power
        '
        Me.txtAntenna1Power.Location = New System.Drawing.Point(140, 124)
        Me.txtAntenna1Power.Name = "txtAntenna1Power"
        Me.txtAntenna1Power.Size = New System.Drawing.Size(220, 20)
        Me.txtAntenna1Power.TabIndex = 8
        '
        'lblAntenna2Power
        '
        Me.lblAntenna2Power.AutoSize = True
        Me.lblAntenna2Power.Location = New System.Drawing.Point(8, 154)
        Me.lblAntenna2Power.Name = "lblAntenna2Power"
        Me.lblAntenna2Power.Size = New System.Drawing.Size(120, 13)
        Me.lblAntenna2Power.TabIndex = 9
        Me.lblAntenna2Power.Text = "Antenna 2 Power (mW)"
        '
        'txtAntenna2Power
        '
        Me.txtAntenna2Power.Location = New System.Drawing.Point(140, 150)
        Me.txtAntenna2Power.Name = "txtAntenna2Power"
        Me.txtAntenna2Power.Size = New System.Drawing.Size(220, 20)
        Me.txtAntenna2Power.TabIndex = 10
        '
        'grpFolders
        '
        Me.grpFolders.Controls.Add(Me.chkUseCamera)
        Me.grpFolders.Controls.Add(Me.lblPhotoStorageLocation)
        Me.grpFolders.Controls.Add(Me.txtPhotoStorageLocation)
        Me.grpFolders.Controls.Add(Me.lblCE_DB_Location)
        Me.grpFolders.Controls.Add(Me.txtCE_DB_Location)
        Me.grpFolders.Controls.Add(Me.lblToolFilePath)
        Me.grpFolders.Controls.Add(Me.txtToolFilePath)
        Me.grpFolders.Controls.Add(Me.lblToolFileName)
        Me.grpFolders.Controls.Add(Me.txtToolFileName)
        Me.grpFolders.Location = New System.Drawing.Point(396, 200)
        Me.grpFolders.Name = "grpFolders"
        Me.grpFolders.Size = New System.Drawing.Size(372, 154)
        Me.grpFolders.TabIndex = 4
        Me.grpFolders.Text = "Camera and Folders"
        '
        'chkUseCamera
        '
        Me.chkUseCamera.Location = New System.Drawing.Point(140, 22)
        Me.chkUseCamera.Name = "chkUseCamera"
        Me.chkUseCamera.Size = New System.Drawing.Size(200, 17)
        Me.chkUseCamera.TabIndex = 0
        Me.chkUseCamera.Text = "Use Camera"
        Me.chkUseCamera.UseVisualStyleBackColor = True
        '
        'lblPhotoStorageLocation
        '
        Me.lblPhotoStorageLocation.AutoSize = True
        Me.lblPhotoStorageLocation.Location = New System.Drawing.Point(8, 50)
        Me.lblPhotoStorageLocation.Name = "lblPhotoStorageLocation"
        Me.lblPhotoStorageLocation.Size = New System.Drawing.Size(120, 13)
        Me.lblPhotoStorageLocation.TabIndex = 1
        Me.lblPhotoStorageLocation.Text = "Photo Folder"
        '
        'txtPhotoStorageLocation
        '
        Me.txtPhotoStorageLocation.Location = New System.Drawing.Point(140, 46)
        Me.txtPhotoStorageLocation.Name = "txtPhotoStorageLocation"
        Me.txtPhotoStorageLocation.Size = New System.Drawing.Size(220, 20)
        Me.txtPhotoStorageLocation.TabIndex = 2
        '
        'lblCE_DB_Location
        '
        Me.lblCE_DB_Location.AutoSize = True
        Me.lblCE_DB_Location.Location = New System.Drawing.Point(8, 76)
        Me.lblCE_DB_Location.Name = "lblCE_DB_Location"
        Me.lblCE_DB_Location.Size = New System.Drawing.Size(120, 13)
        Me.lblCE_DB_Location.TabIndex = 3
        Me.lblCE_DB_Location.Text = "Handheld Database"
        '
        'txtCE_DB_Location
        '
        Me.txtCE_DB_Location.Location = New System.Drawing.Point(140, 72)
        Me.txtCE_DB_Location.Name = "txtCE_DB_Location"
        Me.txtCE_DB_Location.Size = New System.Drawing.Size(220, 20)
        Me.txtCE_DB_Location.TabIndex = 4
        '
        'lblToolFilePath
        '
        Me.lblToolFilePath.AutoSize = True
        Me.lblToolFilePath.Location = New System.Drawing.Point(8, 102)
        Me.lblToolFilePath.Name = "lblToolFilePath"
        Me.lblToolFilePath.Size = New System.Drawing.Size(120, 13)
        Me.lblToolFilePath.TabIndex = 5
        Me.lblToolFilePath.Text = "Tool File Folder"
        '
        'txtToolFilePath
        '
        Me.txtToolFilePath.Location = New System.Drawing.Point(140, 98)
        Me.txtToolFilePath.Name = "txtToolFilePath"
        Me.txtToolFilePath.Size = New System.Drawing.Size(220, 20)
        Me.txtToolFilePath.TabIndex = 6
        '
        'lblToolFileName
        '
        Me.lblToolFileName.AutoSize = True
        Me.lblToolFileName.Location = New System.Drawing.Point(8, 128)
        Me.lblToolFileName.Name = "lblToolFileName"
        Me.lblToolFileName.Size = New System.Drawing.Size(120, 13)
        Me.lblToolFileName.TabIndex = 7
        Me.lblToolFileName.Text = "Tool File Name"
        '
        'txtToolFileName
        '
        Me.txtToolFileName.Location = New System.Drawing.Point(140, 124)
        Me.txtToolFileName.Name = "txtToolFileName"
        Me.txtToolFileName.Size = New System.Drawing.Size(220, 20)
        Me.txtToolFileName.TabIndex = 8
        '
        'grpMachineVision
        '
        Me.grpMachineVision.Controls.Add(Me.chkUseMachineVision)
        Me.grpMachineVision.Controls.Add(Me.lblNMVURL)
        Me.grpMachineVision.Controls.Add(Me.txtNMVURL)
        Me.grpMachineVision.Controls.Add(Me.lblNMVUID)
        Me.grpMachineVision.Controls.Add(Me.txtNMVUID)
        Me.grpMachineVision.Controls.Add(Me.lblNMVPW)
        Me.grpMachineVision.Controls.Add(Me.txtNMVPW)
        Me.grpMachineVision.Location = New System.Drawing.Point(396, 362)
        Me.grpMachineVision.Name = "grpMachineVision"
        Me.grpMachineVision.Size = New System.Drawing.Size(372, 128)
        Me.grpMachineVision.TabIndex = 5
        Me.grpMachineVision.Text = "Machine Vision"
        '
        'chkUseMachineVision
        '
        Me.chkUseMachineVision.Location = New System.Drawing.Point(140, 22)
        Me.chkUseMachineVision.Name = "chkUseMachineVision"
        Me.chkUseMachineVision.Size = New System.Drawing.Size(200, 17)
        Me.chkUseMachineVision.TabIndex = 0
        Me.chkUseMachineVision.Text = "Use Machine Vision"
        Me.chkUseMachineVision.UseVisualStyleBackColor = True
        '
        'lblNMVURL
        '
        Me.lblNMVURL.AutoSize = True
        Me.lblNMVURL.Location = New System.Drawing.Point(8, 50)
        Me.lblNMVURL.Name = "lblNMVURL"
        Me.lblNMVURL.Size = New System.Drawing.Size(120, 13)
        Me.lblNMVURL.TabIndex = 1
        Me.lblNMVURL.Text = "Service URL"
        '
        'txtNMVURL
        '
        Me.txtNMVURL.Location = New System.Drawing.Point(140, 46)
        Me.txtNMVURL.Name = "txtNMVURL"
        Me.txtNMVURL.Size = New System.Drawing.Size(220, 20)
        Me.txtNMVURL.TabIndex = 2
        '
        'lblNMVUID
        '
        Me.lblNMVUID.AutoSize = True
        Me.lblNMVUID.Location = New System.Drawing.Point(8, 76)
        Me.lblNMVUID.Name = "lblNMVUID"
        Me.lblNMVUID.Size = New System.Drawing.Size(120, 13)
        Me.lblNMVUID.TabIndex = 3
        Me.lblNMVUID.Text = "User ID"
        '
        'txtNMVUID
        '
        Me.txtNMVUID.Location = New System.Drawing.Point(140, 72)
        Me.txtNMVUID.Name = "txtNMVUID"
        Me.txtNMVUID.Size = New System.Drawing.Size(220, 20)
        Me.txtNMVUID.TabIndex = 4
        '
        'lblNMVPW
        '
        Me.lblNMVPW.AutoSize = True
        Me.lblNMVPW.Location = New System.Drawing.Point(8, 102)
        Me.lblNMVPW.Name = "lblNMVPW"
        Me.lblNMVPW.Size = New System.Drawing.Size(120, 13)
        Me.lblNMVPW.TabIndex = 5
        Me.lblNMVPW.Text = "Password"
        '
        'txtNMVPW
        '
        Me.txtNMVPW.Location = New System.Drawing.Point(140, 98)
        Me.txtNMVPW.Name = "txtNMVPW"
        Me.txtNMVPW.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtNMVPW.Size = New System.Drawing.Size(220, 20)
        Me.txtNMVPW.TabIndex = 6
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(560, 502)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(100, 23)
        Me.btnSave.TabIndex = 6
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(668, 502)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 23)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnSyncHandHeld
        '
        Me.btnSyncHandHeld.Location = New System.Drawing.Point(12, 502)
        Me.btnSyncHandHeld.Name = "btnSyncHandHeld"
        Me.btnSyncHandHeld.Size = New System.Drawing.Size(150, 23)
        Me.btnSyncHandHeld.TabIndex = 8
        Me.btnSyncHandHeld.Text = "Sync Handheld Database"
        Me.btnSyncHandHeld.UseVisualStyleBackColor = True
        '
        'btnLoadToolTable
        '
        Me.btnLoadToolTable.Location = New System.Drawing.Point(170, 502)
        Me.btnLoadToolTable.Name = "btnLoadToolTable"
        Me.btnLoadToolTable.Size = New System.Drawing.Size(120, 23)
        Me.btnLoadToolTable.TabIndex = 9
        Me.btnLoadToolTable.Text = "Load Tool Table"
        Me.btnLoadToolTable.UseVisualStyleBackColor = True
        '
        'btnViewLogs
        '
        Me.btnViewLogs.Location = New System.Drawing.Point(298, 502)
        Me.btnViewLogs.Name = "btnViewLogs"
        Me.btnViewLogs.Size = New System.Drawing.Size(120, 23)
        Me.btnViewLogs.TabIndex = 10
        Me.btnViewLogs.Text = "Handheld Logs"
        Me.btnViewLogs.UseVisualStyleBackColor = True
        '
        'frmSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(780, 538)
        Me.Controls.Add(Me.btnViewLogs)
        Me.Controls.Add(Me.btnLoadToolTable)
        Me.Controls.Add(Me.btnSyncHandHeld)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.grpMachineVision)
        Me.Controls.Add(Me.grpFolders)
        Me.Controls.Add(Me.grpReader)
        Me.Controls.Add(Me.grpTimeouts)
        Me.Controls.Add(Me.grpStation)
        Me.Controls.Add(Me.grpDatabase)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Settings"
        Me.grpDatabase.ResumeLayout(False)
        Me.grpDatabase.PerformLayout()
        Me.grpStation.ResumeLayout(False)
        Me.grpStation.PerformLayout()
        Me.grpTimeouts.ResumeLayout(False)
        Me.grpTimeouts.PerformLayout()
        Me.grpReader.ResumeLayout(False)
        Me.grpReader.PerformLayout()
        Me.grpFolders.ResumeLayout(False)
        Me.grpFolders.PerformLayout()
        Me.grpMachineVision.ResumeLayout(False)
        Me.grpMachineVision.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grpDatabase As System.Windows.Forms.GroupBox
    Friend WithEvents lblSQLConnectionString As System.Windows.Forms.Label
    Friend WithEvents txtSQLConnectionString As System.Windows.Forms.TextBox
    Friend WithEvents lblDBName As System.Windows.Forms.Label
    Friend WithEvents txtDBName As System.Windows.Forms.TextBox
    Friend WithEvents grpStation As System.Windows.Forms.GroupBox
    Friend WithEvents lblCartID As System.Windows.Forms.Label
    Friend WithEvents txtCartID As System.Windows.Forms.TextBox
    Friend WithEvents lblEmployeeIDType As System.Windows.Forms.Label
    Friend WithEvents cboEmployeeIDType As System.Windows.Forms.ComboBox
    Friend WithEvents lblCompanyLogoPath As System.Windows.Forms.Label
    Friend WithEvents txtCompanyLogoPath As System.Windows.Forms.TextBox
    Friend WithEvents chkUseWorkPackage As System.Windows.Forms.CheckBox
    Friend WithEvents chkDemoMode As System.Windows.Forms.CheckBox
    Friend WithEvents grpTimeouts As System.Windows.Forms.GroupBox
    Friend WithEvents lblMessageTimeOutSeconds As System.Windows.Forms.Label
    Friend WithEvents txtMessageTimeOutSeconds As System.Windows.Forms.TextBox
    Friend WithEvents lblPhotoTimeOutSeconds As System.Windows.Forms.Label
    Friend WithEvents txtPhotoTimeOutSeconds As System.Windows.Forms.TextBox
    Friend WithEvents grpReader As System.Windows.Forms.GroupBox
    Friend WithEvents lblReaderType As System.Windows.Forms.Label
    Friend WithEvents cboReaderType As System.Windows.Forms.ComboBox
    Friend WithEvents lblL400IPAddress As System.Windows.Forms.Label
    Friend WithEvents txtL400IPAddress As System.Windows.Forms.TextBox
    Friend WithEvents chkL400UseUSB As System.Windows.Forms.CheckBox
    Friend WithEvents lblL400Antennas As System.Windows.Forms.Label
    Friend WithEvents txtL400Antennas As System.Windows.Forms.TextBox
    Friend WithEvents lblAntenna1Power As System.Windows.Forms.Label
    Friend WithEvents txtAntenna1Power As System.Windows.Forms.TextBox
    Friend WithEvents lblAntenna2Power As System.Windows.Forms.Label
    Friend WithEvents txtAntenna2Power As System.Windows.Forms.TextBox
    Friend WithEvents grpFolders As System.Windows.Forms.GroupBox
    Friend WithEvents chkUseCamera As System.Windows.Forms.CheckBox
    Friend WithEvents lblPhotoStorageLocation As System.Windows.Forms.Label
    Friend WithEvents txtPhotoStorageLocation As System.Windows.Forms.TextBox
    Friend WithEvents lblCE_DB_Location As System.Windows.Forms.Label
    Friend WithEvents txtCE_DB_Location As System.Windows.Forms.TextBox
    Friend WithEvents lblToolFilePath As System.Windows.Forms.Label
    Friend WithEvents txtToolFilePath As System.Windows.Forms.TextBox
    Friend WithEvents lblToolFileName As System.Windows.Forms.Label
    Friend WithEvents txtToolFileName As System.Windows.Forms.TextBox
    Friend WithEvents grpMachineVision As System.Windows.Forms.GroupBox
    Friend WithEvents chkUseMachineVision As System.Windows.Forms.CheckBox
    Friend WithEvents lblNMVURL As System.Windows.Forms.Label
    Friend WithEvents txtNMVURL As System.Windows.Forms.TextBox
    Friend WithEvents lblNMVUID As System.Windows.Forms.Label
    Friend WithEvents txtNMVUID As System.Windows.Forms.TextBox
    Friend WithEvents lblNMVPW As System.Windows.Forms.Label
    Friend WithEvents txtNMVPW As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnSyncHandHeld As System.Windows.Forms.Button
    Friend WithEvents btnLoadToolTable As System.Windows.Forms.Button
    Friend WithEvents btnViewLogs As System.Windows.Forms.Button
End Class
