<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
        Partial Class frmReadBadge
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
        Me.pnlInner = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.txtBadgeNumber = New System.Windows.Forms.TextBox()
        Me.pnlInner.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlInner
        '
        Me.pnlInner.BackColor = System.Drawing.Color.PowderBlue
        Me.pnlInner.Controls.Add(Me.btnCancel)
        Me.pnlInner.Controls.Add(Me.btnOK)
        Me.pnlInner.Controls.Add(Me.lblMessage)
        Me.pnlInner.Controls.Add(Me.txtBadgeNumber)
        Me.pnlInner.Location = New System.Drawing.Point(12, 12)
        Me.pnlInner.Name = "pnlInner"
        Me.pnlInner.Size = New System.Drawing.Size(313, 321)
        Me.pnlInner.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(89, 284)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(108, 24)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(66, 216)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(152, 46)
        Me.btnOK.TabIndex = 6
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'lblMessage
        '
        Me.lblMessage.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.Location = New System.Drawing.Point(17, 10)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(283, 140)
        Me.lblMessage.TabIndex = 5
        Me.lblMessage.Text = "Enter a badge number in the box below and click 'OK' to begin check in"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtBadgeNumber
        '
        Me.txtBadgeNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBadgeNumber.Location = New System.Drawing.Point(66, 165)
        Me.txtBadgeNumber.Name = "txtBadgeNumber"
        Me.txtBadgeNumber.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtBadgeNumber.Size = New System.Drawing.Size(152, 26)
        Me.txtBadgeNumber.TabIndex = 0
        Me.txtBadgeNumber.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'frmReadBadge
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.MediumBlue
        Me.ClientSize = New System.Drawing.Size(339, 349)
        Me.Controls.Add(Me.pnlInner)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmReadBadge"
        Me.Opacity = 0.9R
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Read Badge"
        Me.pnlInner.ResumeLayout(False)
        Me.pnlInner.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlInner As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents txtBadgeNumber As System.Windows.Forms.TextBox
End Class
