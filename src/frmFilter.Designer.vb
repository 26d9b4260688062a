<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFilter
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblSite = New System.Windows.Forms.Label
        Me.cbSite = New System.Windows.Forms.ComboBox
        Me.rbAllctive = New System.Windows.Forms.RadioButton
        Me.rbActive = New System.Windows.Forms.RadioButton
        Me.rbInactive = New System.Windows.Forms.RadioButton
        Me.lblAfter = New System.Windows.Forms.Label
        Me.tbAfter = New System.Windows.Forms.TextBox
        Me.lblBefore = New System.Windows.Forms.Label
        Me.tbBefore = New System.Windows.Forms.TextBox
        Me.lblID = New System.Windows.Forms.Label
        Me.tbID = New System.Windows.Forms.TextBox
        Me.lblName = New System.Windows.Forms.Label
        Me.tbName = New System.Windows.Forms.TextBox
        Me.lblStatus = New System.Windows.Forms.Label
        Me.cbStatus = New System.Windows.Forms.ComboBox
        Me.cbFldSize = New System.Windows.Forms.CheckBox
        Me.cbAll = New System.Windows.Forms.CheckBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblSite
        '
        Me.lblSite.Location = New System.Drawing.Point(12, 15)
        Me.lblSite.Size = New System.Drawing.Size(90, 16)
        Me.lblSite.Text = "Site"
        '
        'cbSite
        '
        Me.cbSite.DisplayMember = "Text"
        Me.cbSite.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSite.Location = New System.Drawing.Point(108, 12)
        Me.cbSite.Name = "cbSite"
        Me.cbSite.Size = New System.Drawing.Size(200, 21)
        Me.cbSite.TabIndex = 0
        '
        'rbAllctive
        '
        Me.rbAllctive.Checked = True
        Me.rbAllctive.Location = New System.Drawing.Point(108, 40)
        Me.rbAllctive.Name = "rbAllctive"
        Me.rbAllctive.Size = New System.Drawing.Size(60, 20)
        Me.rbAllctive.TabIndex = 1
        Me.rbAllctive.Text = "All"
        '
        'rbActive
        '
        Me.rbActive.Location = New System.Drawing.Point(170, 40)
        Me.rbActive.Name = "rbActive"
        Me.rbActive.Size = New System.Drawing.Size(65, 20)
        Me.rbActive.TabIndex = 2
        Me.rbActive.Text = "Active"
        '
        'rbInactive
        '
        Me.rbInactive.Location = New System.Drawing.Point(238, 40)
        Me.rbInactive.Name = "rbInactive"
        Me.rbInactive.Size = New System.Drawing.Size(75, 20)
        Me.rbInactive.TabIndex = 3
        Me.rbInactive.Text = "Inactive"
        '
        'lblAfter
        '
        Me.lblAfter.Location = New System.Drawing.Point(12, 69)
        Me.lblAfter.Size = New System.Drawing.Size(90, 16)
        Me.lblAfter.Text = "Created after"
        '
        'tbAfter
        '
        Me.tbAfter.Location = New System.Drawing.Point(108, 66)
        Me.tbAfter.Name = "tbAfter"
        Me.tbAfter.Size = New System.Drawing.Size(200, 20)
        Me.tbAfter.TabIndex = 4
        '
        'lblBefore
        '
        Me.lblBefore.Location = New System.Drawing.Point(12, 95)
        Me.lblBefore.Size = New System.Drawing.Size(90, 16)
        Me.lblBefore.Text = "Created before"
        '
        'tbBefore
        '
        Me.tbBefore.Location = New System.Drawing.Point(108, 92)
        Me.tbBefore.Name = "tbBefore"
        Me.tbBefore.Size = New System.Drawing.Size(200, 20)
        Me.tbBefore.TabIndex = 5
        '
        'lblID
        '
        Me.lblID.Location = New System.Drawing.Point(12, 121)
        Me.lblID.Size = New System.Drawing.Size(90, 16)
        Me.lblID.Text = "ID"
        '
        'tbID
        '
        Me.tbID.Location = New System.Drawing.Point(108, 118)
        Me.tbID.Name = "tbID"
        Me.tbID.Size = New System.Drawing.Size(200, 20)
        Me.tbID.TabIndex = 6
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(12, 147)
        Me.lblName.Size = New System.Drawing.Size(90, 16)
        Me.lblName.Text = "Name"
        '
        'tbName
        '
        Me.tbName.Location = New System.Drawing.Point(108, 144)
        Me.tbName.Name = "tbName"
        Me.tbName.Size = New System.Drawing.Size(200, 20)
        Me.tbName.TabIndex = 7
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(12, 173)
        Me.lblStatus.Size = New System.Drawing.Size(90, 16)
        Me.lblStatus.Text = "Status"
        '
        'cbStatus
        '
        Me.cbStatus.DisplayMember = "Text"
        Me.cbStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbStatus.Location = New System.Drawing.Point(108, 170)
        Me.cbStatus.Name = "cbStatus"
        Me.cbStatus.Size = New System.Drawing.Size(200, 21)
        Me.cbStatus.TabIndex = 8
        '
        'cbFldSize
        '
        Me.cbFldSize.Location = New System.Drawing.Point(108, 198)
        Me.cbFldSize.Name = "cbFldSize"
        Me.cbFldSize.Size = New System.Drawing.Size(200, 20)
        Me.cbFldSize.TabIndex = 9
        Me.cbFldSize.Text = "Show folder size"
        '
        'cbAll
        '
        Me.cbAll.Location = New System.Drawing.Point(108, 222)
        Me.cbAll.Name = "cbAll"
        Me.cbAll.Size = New System.Drawing.Size(200, 20)
        Me.cbAll.TabIndex = 10
        Me.cbAll.Text = "All folders"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(152, 254)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 24)
        Me.btnOK.TabIndex = 11
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(233, 254)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 24)
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "Cancel"
        '
        'frmFilter
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(322, 290)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblSite, Me.cbSite, Me.rbAllctive, Me.rbActive, Me.rbInactive, Me.lblAfter, Me.tbAfter, Me.lblBefore, Me.tbBefore, Me.lblID, Me.tbID, Me.lblName, Me.tbName, Me.lblStatus, Me.cbStatus, Me.cbFldSize, Me.cbAll, Me.btnOK, Me.btnCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFilter"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Archive Filter"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblSite As System.Windows.Forms.Label
    Friend WithEvents cbSite As System.Windows.Forms.ComboBox
    Friend WithEvents rbAllctive As System.Windows.Forms.RadioButton
    Friend WithEvents rbActive As System.Windows.Forms.RadioButton
    Friend WithEvents rbInactive As System.Windows.Forms.RadioButton
    Friend WithEvents lblAfter As System.Windows.Forms.Label
    Friend WithEvents tbAfter As System.Windows.Forms.TextBox
    Friend WithEvents lblBefore As System.Windows.Forms.Label
    Friend WithEvents tbBefore As System.Windows.Forms.TextBox
    Friend WithEvents lblID As System.Windows.Forms.Label
    Friend WithEvents tbID As System.Windows.Forms.TextBox
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents tbName As System.Windows.Forms.TextBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents cbStatus As System.Windows.Forms.ComboBox
    Friend WithEvents cbFldSize As System.Windows.Forms.CheckBox
    Friend WithEvents cbAll As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
