<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmViewLogs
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
        Me.tvLogs = New System.Windows.Forms.TreeView
        Me.rtbLogs = New System.Windows.Forms.RichTextBox
        Me.SuspendLayout()
        '
        'tvLogs
        '
        Me.tvLogs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tvLogs.Location = New System.Drawing.Point(9, 10)
        Me.tvLogs.Name = "tvLogs"
        Me.tvLogs.Size = New System.Drawing.Size(204, 535)
        Me.tvLogs.TabIndex = 0
        '
        'rtbLogs
        '
        Me.rtbLogs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.rtbLogs.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbLogs.Location = New System.Drawing.Point(219, 10)
        Me.rtbLogs.Name = "rtbLogs"
        Me.rtbLogs.Size = New System.Drawing.Size(456, 534)
        Me.rtbLogs.TabIndex = 1
        Me.rtbLogs.Text = ""
        '
        'frmViewLogs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(687, 560)
        Me.Controls.Add(Me.rtbLogs)
        Me.Controls.Add(Me.tvLogs)
        Me.Name = "frmViewLogs"
        Me.Text = "HandHeld Log Viewer"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tvLogs As System.Windows.Forms.TreeView
    Friend WithEvents rtbLogs As System.Windows.Forms.RichTextBox
End Class
