<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditRemarks
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblWG = New System.Windows.Forms.Label()
        Me.btnRemoveRemark = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.txtNewRemark = New System.Windows.Forms.TextBox()
        Me.btnAddRemark = New System.Windows.Forms.Button()
        Me.btnDone = New System.Windows.Forms.Button()
        Me.lstRemarks = New System.Windows.Forms.ListBox()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblWG
        '
        Me.lblWG.AutoSize = True
        Me.lblWG.Location = New System.Drawing.Point(11, 11)
        Me.lblWG.Name = "lblWG"
        Me.lblWG.Size = New System.Drawing.Size(97, 13)
        Me.lblWG.TabIndex = 8
        Me.lblWG.Text = "Enter New Remark"
        '
        'btnRemoveRemark
        '
        Me.btnRemoveRemark.Location = New System.Drawing.Point(12, 143)
        Me.btnRemoveRemark.Name = "btnRemoveRemark"
        Me.btnRemoveRemark.Size = New System.Drawing.Size(156, 23)
        Me.btnRemoveRemark.TabIndex = 8
        Me.btnRemoveRemark.Text = "Remove Remark"
        Me.btnRemoveRemark.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblWG)
        Me.Panel1.Controls.Add(Me.txtNewRemark)
        Me.Panel1.Controls.Add(Me.btnAddRemark)
        Me.Panel1.Location = New System.Drawing.Point(12, 195)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(717, 95)
        Me.Panel1.TabIndex = 10
        '
        'txtNewRemark
        '
        Me.txtNewRemark.Location = New System.Drawing.Point(10, 32)
        Me.txtNewRemark.Name = "txtNewRemark"
        Me.txtNewRemark.Size = New System.Drawing.Size(694, 20)
        Me.txtNewRemark.TabIndex = 1
        '
        'btnAddRemark
        '
        Me.btnAddRemark.Location = New System.Drawing.Point(10, 58)
        Me.btnAddRemark.Name = "btnAddRemark"
        Me.btnAddRemark.Size = New System.Drawing.Size(156, 23)
        Me.btnAddRemark.TabIndex = 2
        Me.btnAddRemark.Text = "Add Remark"
        Me.btnAddRemark.UseVisualStyleBackColor = True
        '
        'btnDone
        '
        Me.btnDone.Location = New System.Drawing.Point(22, 322)
        Me.btnDone.Name = "btnDone"
        Me.btnDone.Size = New System.Drawing.Size(156, 23)
        Me.btnDone.TabIndex = 9
        Me.btnDone.Text = "Done"
        Me.btnDone.UseVisualStyleBackColor = True
        '
        'lstRemarks
        '
        Me.lstRemarks.FormattingEnabled = True
        Me.lstRemarks.Location = New System.Drawing.Point(12, 16)
        Me.lstRemarks.Name = "lstRemarks"
        Me.lstRemarks.Size = New System.Drawing.Size(717, 121)
        Me.lstRemarks.TabIndex = 11
        '
        'frmEditRemarks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(741, 357)
        Me.Controls.Add(Me.btnRemoveRemark)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnDone)
        Me.Controls.Add(Me.lstRemarks)
        Me.Name = "frmEditRemarks"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Edit Remarks"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblWG As Label
    Friend WithEvents btnRemoveRemark As Button
    Friend WithEvents Panel1 As Panel
    Friend WithEvents txtNewRemark As TextBox
    Friend WithEvents btnAddRemark As Button
    Friend WithEvents btnDone As Button
    Friend WithEvents lstRemarks As ListBox
End Class
