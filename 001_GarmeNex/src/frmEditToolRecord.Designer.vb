<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditToolRecord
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
        Me.lblToolID = New System.Windows.Forms.Label()
        Me.txtToolID = New System.Windows.Forms.TextBox()
        Me.lblTagID = New System.Windows.Forms.Label()
        Me.txtTagID = New System.Windows.Forms.TextBox()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.lblSerialNumber = New System.Windows.Forms.Label()
        Me.txtSerialNumber = New System.Windows.Forms.TextBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.cboStatus = New System.Windows.Forms.ComboBox()
        Me.lblZone = New System.Windows.Forms.Label()
        Me.cboZone = New System.Windows.Forms.ComboBox()
        Me.lblWorkGroup = New System.Windows.Forms.Label()
        Me.cboWorkGroup = New System.Windows.Forms.ComboBox()
        Me.lblQuantity = New System.Windows.Forms.Label()
        Me.txtQuantity = New System.Windows.Forms.TextBox()
        Me.chkInspected = New System.Windows.Forms.CheckBox()
        Me.chkLanyard = New System.Windows.Forms.CheckBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblToolID
        '
        Me.lblToolID.AutoSize = True
        Me.lblToolID.Location = New System.Drawing.Point(12, 18)
        Me.lblToolID.Name = "lblToolID"
        Me.lblToolID.Size = New System.Drawing.Size(80, 13)
        Me.lblToolID.TabIndex = 0
        Me.lblToolID.Text = "Tool ID"
        '
        'txtToolID
        '
        Me.txtToolID.Location = New System.Drawing.Point(110, 15)
        Me.txtToolID.Name = "txtToolID"
        Me.txtToolID.ReadOnly = True
        Me.txtToolID.Size = New System.Drawing.Size(250, 20)
        Me.txtToolID.TabIndex = 1
        '
        'lblTagID
        '
        Me.lblTagID.AutoSize = True
        Me.lblTagID.Location = New System.Drawing.Point(12, 46)
        Me.lblTagID.Name = "lblTagID"
        Me.lblTagID.Size = New System.Drawing.Size(80, 13)
        Me.lblTagID.TabIndex = 2
        Me.lblTagID.Text = "Tag ID"
        '
        'txtTagID
        '
        Me.txtTagID.Location = New System.Drawing.Point(110, 43)
        Me.txtTagID.Name = "txtTagID"
        Me.txtTagID.ReadOnly = True
        Me.txtTagID.Size = New System.Drawing.Size(250, 20)
        Me.txtTagID.TabIndex = 3
        '
        'lblDescription
        '
        Me.lblDescription.AutoSize = True
        Me.lblDescription.Location = New System.Drawing.Point(12, 74)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(80, 13)
        Me.lblDescription.TabIndex = 4
        Me.lblDescription.Text = "Description"
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(110, 71)
        Me.txtDescription.MaxLength = 50
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(250, 20)
        Me.txtDescription.TabIndex = 5
        '
        'lblSerialNumber
        '
        Me.lblSerialNumber.AutoSize = True
        Me.lblSerialNumber.Location = New System.Drawing.Point(12, 102)
        Me.lblSerialNumber.Name = "lblSerialNumber"
        Me.lblSerialNumber.Size = New System.Drawing.Size(80, 13)
        Me.lblSerialNumber.TabIndex = 6
        Me.lblSerialNumber.Text = "Serial Number"
        '
        'txtSerialNumber
        '
        Me.txtSerialNumber.Location = New System.Drawing.Point(110, 99)
        Me.txtSerialNumber.MaxLength = 50
        Me.txtSerialNumber.Name = "txtSerialNumber"
        Me.txtSerialNumber.Size = New System.Drawing.Size(250, 20)
        Me.txtSerialNumber.TabIndex = 7
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(12, 130)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(80, 13)
        Me.lblStatus.TabIndex = 8
        Me.lblStatus.Text = "Status"
        '
        'cboStatus
        '
        Me.cboStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStatus.FormattingEnabled = True
        Me.cboStatus.Location = New System.Drawing.Point(110, 127)
        Me.cboStatus.Name = "cboStatus"
        Me.cboStatus.Size = New System.Drawing.Size(250, 21)
        Me.cboStatus.TabIndex = 9
        '
        'lblZone
        '
        Me.lblZone.AutoSize = True
        Me.lblZone.Location = New System.Drawing.Point(12, 158)
        Me.lblZone.Name = "lblZone"
        Me.lblZone.Size = New System.Drawing.Size(80, 13)
        Me.lblZone.TabIndex = 10
        Me.lblZone.Text = "Zone"
        '
        'cboZone
        '
        Me.cboZone.FormattingEnabled = True
        Me.cboZone.Location = New System.Drawing.Point(110, 155)
        Me.cboZone.Name = "cboZone"
        Me.cboZone.Size = New System.Drawing.Size(250, 21)
        Me.cboZone.TabIndex = 11
        '
        'lblWorkGroup
        '
        Me.lblWorkGroup.AutoSize = True
        Me.lblWorkGroup.Location = New System.Drawing.Point(12, 186)
        Me.lblWorkGroup.Name = "lblWorkGroup"
        Me.lblWorkGroup.Size = New System.Drawing.Size(80, 13)
        Me.lblWorkGroup.TabIndex = 12
        Me.lblWorkGroup.Text = "WorkGroup"
        '
        'cboWorkGroup
        '
        Me.cboWorkGroup.FormattingEnabled = True
        Me.cboWorkGroup.Location = New System.Drawing.Point(110, 183)
        Me.cboWorkGroup.Name = "cboWorkGroup"
        Me.cboWorkGroup.Size = New System.Drawing.Size(250, 21)
        Me.cboWorkGroup.TabIndex = 13
        '
        'lblQuantity
        '
        Me.lblQuantity.AutoSize = True
        Me.lblQuantity.Location = New System.Drawing.Point(12, 214)
        Me.lblQuantity.Name = "lblQuantity"
        Me.lblQuantity.Size = New System.Drawing.Size(80, 13)
        Me.lblQuantity.TabIndex = 14
        Me.lblQuantity.Text = "Quantity"
        '
        'txtQuantity
        '
        Me.txtQuantity.Location = New System.Drawing.Point(110, 211)
        Me.txtQuantity.Name = "txtQuantity"
        Me.txtQuantity.Size = New System.Drawing.Size(250, 20)
        Me.txtQuantity.TabIndex = 15
        '
        'chkInspected
        '
        Me.chkInspected.Location = New System.Drawing.Point(110, 239)
        Me.chkInspected.Name = "chkInspected"
        Me.chkInspected.Size = New System.Drawing.Size(80, 17)
        Me.chkInspected.TabIndex = 16
        Me.chkInspected.Text = "Inspected"
        Me.chkInspected.UseVisualStyleBackColor = True
        '
        'chkLanyard
        '
        Me.chkLanyard.Location = New System.Drawing.Point(210, 239)
        Me.chkLanyard.Name = "chkLanyard"
        Me.chkLanyard.Size = New System.Drawing.Size(80, 17)
        Me.chkLanyard.TabIndex = 17
        Me.chkLanyard.Text = "Lanyard"
        Me.chkLanyard.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(110, 273)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(100, 23)
        Me.btnSave.TabIndex = 18
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(260, 273)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 23)
        Me.btnCancel.TabIndex = 19
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmEditToolRecord
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(374, 308)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.chkLanyard)
        Me.Controls.Add(Me.chkInspected)
        Me.Controls.Add(Me.txtQuantity)
        Me.Controls.Add(Me.lblQuantity)
        Me.Controls.Add(Me.cboWorkGroup)
        Me.Controls.Add(Me.lblWorkGroup)
        Me.Controls.Add(Me.cboZone)
        Me.Controls.Add(Me.lblZone)
        Me.Controls.Add(Me.cboStatus)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.txtSerialNumber)
        Me.Controls.Add(Me.lblSerialNumber)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.txtTagID)
        Me.Controls.Add(Me.lblTagID)
        Me.Controls.Add(Me.txtToolID)
        Me.Controls.Add(Me.lblToolID)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEditToolRecord"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Edit Item"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblToolID As System.Windows.Forms.Label
    Friend WithEvents txtToolID As System.Windows.Forms.TextBox
    Friend WithEvents lblTagID As System.Windows.Forms.Label
    Friend WithEvents txtTagID As System.Windows.Forms.TextBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents lblSerialNumber As System.Windows.Forms.Label
    Friend WithEvents txtSerialNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents cboStatus As System.Windows.Forms.ComboBox
    Friend WithEvents lblZone As System.Windows.Forms.Label
    Friend WithEvents cboZone As System.Windows.Forms.ComboBox
    Friend WithEvents lblWorkGroup As System.Windows.Forms.Label
    Friend WithEvents cboWorkGroup As System.Windows.Forms.ComboBox
    Friend WithEvents lblQuantity As System.Windows.Forms.Label
    Friend WithEvents txtQuantity As System.Windows.Forms.TextBox
    Friend WithEvents chkInspected As System.Windows.Forms.CheckBox
    Friend WithEvents chkLanyard As System.Windows.Forms.CheckBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
