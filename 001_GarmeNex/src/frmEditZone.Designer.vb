<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditZone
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
        Me.lstZones = New System.Windows.Forms.ListBox()
        Me.btnRemoveZone = New System.Windows.Forms.Button()
        Me.lblNewZone = New System.Windows.Forms.Label()
        Me.txtNewZone = New System.Windows.Forms.TextBox()
        Me.btnAddZone = New System.Windows.Forms.Button()
        Me.btnDone = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lstZones
        '
        Me.lstZones.FormattingEnabled = True
        Me.lstZones.Location = New System.Drawing.Point(12, 12)
        Me.lstZones.Name = "lstZones"
        Me.lstZones.Size = New System.Drawing.Size(300, 160)
        Me.lstZones.TabIndex = 0
        '
        'btnRemoveZone
        '
        Me.btnRemoveZone.Location = New System.Drawing.Point(12, 180)
        Me.btnRemoveZone.Name = "btnRemoveZone"
        Me.btnRemoveZone.Size = New System.Drawing.Size(156, 23)
        Me.btnRemoveZone.TabIndex = 1
        Me.btnRemoveZone.Text = "Remove Zone"
        Me.btnRemoveZone.UseVisualStyleBackColor = True
        '
        'lblNewZone
        '
        Me.lblNewZone.AutoSize = True
        Me.lblNewZone.Location = New System.Drawing.Point(12, 220)
        Me.lblNewZone.Name = "lblNewZone"
        Me.lblNewZone.Size = New System.Drawing.Size(86, 13)
        Me.lblNewZone.TabIndex = 2
        Me.lblNewZone.Text = "Enter New Zone"
        '
        'txtNewZone
        '
        Me.txtNewZone.Location = New System.Drawing.Point(12, 238)
        Me.txtNewZone.MaxLength = 20
        Me.txtNewZone.Name = "txtNewZone"
        Me.txtNewZone.Size = New System.Drawing.Size(300, 20)
        Me.txtNewZone.TabIndex = 3
        '
        'btnAddZone
        '
        Me.btnAddZone.Location = New System.Drawing.Point(12, 264)
        Me.btnAddZone.Name = "btnAddZone"
        Me.btnAddZone.Size = New System.Drawing.Size(156, 23)
        Me.btnAddZone.TabIndex = 4
        Me.btnAddZone.Text = "Add Zone"
        Me.btnAddZone.UseVisualStyleBackColor = True
        '
        'btnDone
        '
        Me.btnDone.Location = New System.Drawing.Point(12, 306)
        Me.btnDone.Name = "btnDone"
        Me.btnDone.Size = New System.Drawing.Size(156, 23)
        Me.btnDone.TabIndex = 5
        Me.btnDone.Text = "Done"
        Me.btnDone.UseVisualStyleBackColor = True
        '
        'frmEditZone
        '
        Me.AcceptButton = Me.btnAddZone
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(324, 341)
        Me.Controls.Add(Me.btnDone)
        Me.Controls.Add(Me.btnAddZone)
        Me.Controls.Add(Me.txtNewZone)
        Me.Controls.Add(Me.lblNewZone)
        Me.Controls.Add(Me.btnRemoveZone)
        Me.Controls.Add(Me.lstZones)
        Me.Name = "frmEditZone"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Edit Zones"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstZones As System.Windows.Forms.ListBox
    Friend WithEvents btnRemoveZone As System.Windows.Forms.Button
    Friend WithEvents lblNewZone As System.Windows.Forms.Label
    Friend WithEvents txtNewZone As System.Windows.Forms.TextBox
    Friend WithEvents btnAddZone As System.Windows.Forms.Button
    Friend WithEvents btnDone As System.Windows.Forms.Button
End Class
