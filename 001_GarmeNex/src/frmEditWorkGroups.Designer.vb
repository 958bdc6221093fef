<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditWorkGroups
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
        Me.lstWorkGroups = New System.Windows.Forms.ListBox()
        Me.btnRemoveWorkGroup = New System.Windows.Forms.Button()
        Me.lblNewWorkGroup = New System.Windows.Forms.Label()
        Me.txtNewWorkGroup = New System.Windows.Forms.TextBox()
        Me.btnAddWorkGroup = New System.Windows.Forms.Button()
        Me.btnDone = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lstWorkGroups
        '
        Me.lstWorkGroups.FormattingEnabled = True
        Me.lstWorkGroups.Location = New System.Drawing.Point(12, 12)
        Me.lstWorkGroups.Name = "lstWorkGroups"
        Me.lstWorkGroups.Size = New System.Drawing.Size(300, 160)
        Me.lstWorkGroups.TabIndex = 0
        '
        'btnRemoveWorkGroup
        '
        Me.btnRemoveWorkGroup.Location = New System.Drawing.Point(12, 180)
        Me.btnRemoveWorkGroup.Name = "btnRemoveWorkGroup"
        Me.btnRemoveWorkGroup.Size = New System.Drawing.Size(156, 23)
        Me.btnRemoveWorkGroup.TabIndex = 1
        Me.btnRemoveWorkGroup.Text = "Remove WorkGroup"
        Me.btnRemoveWorkGroup.UseVisualStyleBackColor = True
        '
        'lblNewWorkGroup
        '
        Me.lblNewWorkGroup.AutoSize = True
        Me.lblNewWorkGroup.Location = New System.Drawing.Point(12, 220)
        Me.lblNewWorkGroup.Name = "lblNewWorkGroup"
        Me.lblNewWorkGroup.Size = New System.Drawing.Size(114, 13)
        Me.lblNewWorkGroup.TabIndex = 2
        Me.lblNewWorkGroup.Text = "Enter New WorkGroup"
        '
        'txtNewWorkGroup
        '
        Me.txtNewWorkGroup.Location = New System.Drawing.Point(12, 238)
        Me.txtNewWorkGroup.MaxLength = 50
        Me.txtNewWorkGroup.Name = "txtNewWorkGroup"
        Me.txtNewWorkGroup.Size = New System.Drawing.Size(300, 20)
        Me.txtNewWorkGroup.TabIndex = 3
        '
        'btnAddWorkGroup
        '
        Me.btnAddWorkGroup.Location = New System.Drawing.Point(12, 264)
        Me.btnAddWorkGroup.Name = "btnAddWorkGroup"
        Me.btnAddWorkGroup.Size = New System.Drawing.Size(156, 23)
        Me.btnAddWorkGroup.TabIndex = 4
        Me.btnAddWorkGroup.Text = "Add WorkGroup"
        Me.btnAddWorkGroup.UseVisualStyleBackColor = True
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
        'frmEditWorkGroups
        '
        Me.AcceptButton = Me.btnAddWorkGroup
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(324, 341)
        Me.Controls.Add(Me.btnDone)
        Me.Controls.Add(Me.btnAddWorkGroup)
        Me.Controls.Add(Me.txtNewWorkGroup)
        Me.Controls.Add(Me.lblNewWorkGroup)
        Me.Controls.Add(Me.btnRemoveWorkGroup)
        Me.Controls.Add(Me.lstWorkGroups)
        Me.Name = "frmEditWorkGroups"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Edit WorkGroups"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstWorkGroups As System.Windows.Forms.ListBox
    Friend WithEvents btnRemoveWorkGroup As System.Windows.Forms.Button
    Friend WithEvents lblNewWorkGroup As System.Windows.Forms.Label
    Friend WithEvents txtNewWorkGroup As System.Windows.Forms.TextBox
    Friend WithEvents btnAddWorkGroup As System.Windows.Forms.Button
    Friend WithEvents btnDone As System.Windows.Forms.Button
End Class
