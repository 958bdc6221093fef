''' <summary>
''' Edits one tool record and saves it with DBMgr.SaveTool. The fields are those UpdateTool
''' writes; Tool ID and Tag ID are shown but not changed here.
''' </summary>
Public Class frmEditToolRecord
    ''' <summary>
    ''' The caller's record, changed in place by btnSave_Click. The caller's object therefore holds
    ''' the edits once they are assigned, even if SaveTool then throws.
    ''' </summary>
    Private ToolRec As ToolRecord

    Public Sub New(ByVal ToolRec As ToolRecord)
        InitializeComponent()
        Me.ToolRec = ToolRec
    End Sub

    Private Sub frmEditToolRecord_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtToolID.Text = ToolRec.ToolId
        txtTagID.Text = ToolRec.TagID
        txtDescription.Text = ToolRec.Description
        txtSerialNumber.Text = ToolRec.SerialNumber
        ' The status list holds the enum's names, so the record's status matches an item by its
        ' ToString and Enum.Parse maps the chosen text back on save.
        cboStatus.Items.AddRange([Enum].GetNames(GetType(ToolRecord.ToolStatusEnum)))
        cboStatus.SelectedItem = ToolRec.ToolStatus.ToString
        For Each zone As String In AllZones
            cboZone.Items.Add(zone)
        Next
        ' Zone and work group are read back from the combos' Text on save, so the text shown here
        ' is what gets written.
        cboZone.Text = ToolRec.CurrentZone
        For Each workGroup As String In AllWorkGroups
            cboWorkGroup.Items.Add(workGroup)
        Next
        cboWorkGroup.Text = ToolRec.CurrentWorkGroup
        txtQuantity.Text = ToolRec.Quantity.ToString
        chkInspected.Checked = ToolRec.Inspected
        chkLanyard.Checked = ToolRec.Lanyard
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            ' Converted first, so a quantity that is not a number leaves the record unchanged.
            Dim Quantity As Integer = CInt(txtQuantity.Text)

            ToolRec.Description = txtDescription.Text
            ToolRec.SerialNumber = txtSerialNumber.Text
            ' Text that is not a name of ToolStatusEnum makes Parse throw. The message is shown
            ' and the form stays open.
            ToolRec.ToolStatus = [Enum].Parse(GetType(ToolRecord.ToolStatusEnum), cboStatus.Text)
            ToolRec.CurrentZone = cboZone.Text
            ToolRec.CurrentWorkGroup = cboWorkGroup.Text
            ToolRec.Quantity = Quantity
            ToolRec.Inspected = chkInspected.Checked
            ToolRec.Lanyard = chkLanyard.Checked
            DBMgr.SaveTool(ToolRec)
            ' The form closes only after SaveTool returns. On any exception it stays open with the
            ' user's input kept.
            Me.Close()
        Catch ex As Exception
            MsgBox(Utilities.getFullErrorMessage(ex))
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
