<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLoadToolTable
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
        Me.pbStatus = New System.Windows.Forms.ProgressBar()
        Me.llCancel = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()
        '
        'pbStatus
        '
        Me.pbStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pbStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.pbStatus.Location = New System.Drawing.Point(0, 36)
        Me.pbStatus.Name = "pbStatus"
        Me.pbStatus.Size = New System.Drawing.Size(557, 23)
        Me.pbStatus.TabIndex = 0
        '
        'llCancel
        '
        Me.llCancel.AutoSize = True
        Me.llCancel.Location = New System.Drawing.Point(505, 9)
        Me.llCancel.Name = "llCancel"
        Me.llCancel.Size = New System.Drawing.Size(40, 13)
        Me.llCancel.TabIndex = 1
        Me.llCancel.TabStop = True
        Me.llCancel.Text = "Cancel"
        '
        'frmLoadToolTable
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(557, 59)
        Me.ControlBox = False
        Me.Controls.Add(Me.llCancel)
        Me.Controls.Add(Me.pbStatus)
        Me.Name = "frmLoadToolTable"
        Me.Opacity = 0.8R
        Me.Text = "Please Wait While Loading Tools Table...."
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pbStatus As System.Windows.Forms.ProgressBar
    Friend WithEvents llCancel As System.Windows.Forms.LinkLabel
End Class
