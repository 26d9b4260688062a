<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWarning
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblW As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWarning))
        Me.lblW = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lblF = New System.Windows.Forms.Label
        Me.tcArchive = New System.Windows.Forms.TabControl
        Me.tpFolders = New System.Windows.Forms.TabPage
        Me.lvFlds = New System.Windows.Forms.ListView
        Me.chName = New System.Windows.Forms.ColumnHeader
        Me.chId = New System.Windows.Forms.ColumnHeader
        Me.chStatus = New System.Windows.Forms.ColumnHeader
        Me.chCreatedBy = New System.Windows.Forms.ColumnHeader
        Me.chCreated = New System.Windows.Forms.ColumnHeader
        Me.chSize = New System.Windows.Forms.ColumnHeader
        Me.lblWarning = New System.Windows.Forms.Label
        Me.tpOptions = New System.Windows.Forms.TabPage
        Me.btnPath = New System.Windows.Forms.Button
        Me.tbPath = New System.Windows.Forms.TextBox
        Me.lblPath = New System.Windows.Forms.Label
        Me.lblMsg = New System.Windows.Forms.Label
        Me.lblArchiveSize = New System.Windows.Forms.Label
        Me.cbArchiveSize = New System.Windows.Forms.ComboBox
        Me.FBD = New System.Windows.Forms.FolderBrowserDialog
        Me.lblAName = New System.Windows.Forms.Label
        Me.tbName = New System.Windows.Forms.TextBox
        Me.tcArchive.SuspendLayout()
        Me.tpFolders.SuspendLayout()
        Me.tpOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblW
        '
        Me.lblW.AutoSize = True
        Me.lblW.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblW.ForeColor = System.Drawing.Color.Red
        Me.lblW.Location = New System.Drawing.Point(202, 9)
        Me.lblW.Name = "lblW"
        Me.lblW.Size = New System.Drawing.Size(87, 22)
        Me.lblW.TabIndex = 0
        Me.lblW.Text = "Warning!"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Enabled = False
        Me.btnOK.Location = New System.Drawing.Point(333, 396)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(84, 24)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(425, 396)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(84, 24)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        '
        'lblF
        '
        Me.lblF.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblF.ForeColor = System.Drawing.Color.Red
        Me.lblF.Location = New System.Drawing.Point(8, 31)
        Me.lblF.Name = "lblF"
        Me.lblF.Size = New System.Drawing.Size(503, 21)
        Me.lblF.TabIndex = 7
        Me.lblF.Text = "Folders and Documents will be removed after archiving"
        Me.lblF.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tcArchive
        '
        Me.tcArchive.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tcArchive.Controls.Add(Me.tpFolders)
        Me.tcArchive.Controls.Add(Me.tpOptions)
        Me.tcArchive.Location = New System.Drawing.Point(9, 55)
        Me.tcArchive.Name = "tcArchive"
        Me.tcArchive.SelectedIndex = 0
        Me.tcArchive.Size = New System.Drawing.Size(501, 341)
        Me.tcArchive.TabIndex = 0
        '
        'tpFolders
        '
        Me.tpFolders.Controls.Add(Me.lvFlds)
        Me.tpFolders.Controls.Add(Me.lblWarning)
        Me.tpFolders.Location = New System.Drawing.Point(4, 22)
        Me.tpFolders.Name = "tpFolders"
        Me.tpFolders.Size = New System.Drawing.Size(493, 315)
        Me.tpFolders.TabIndex = 0
        Me.tpFolders.Text = "Folders"
        Me.tpFolders.UseVisualStyleBackColor = True
        '
        'lvFlds
        '
        Me.lvFlds.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, Me.chId, Me.chStatus, Me.chCreatedBy, Me.chCreated, Me.chSize})
        Me.lvFlds.FullRowSelect = True
        Me.lvFlds.Location = New System.Drawing.Point(-4, 19)
        Me.lvFlds.Name = "lvFlds"
        Me.lvFlds.Size = New System.Drawing.Size(499, 293)
        Me.lvFlds.TabIndex = 11
        Me.lvFlds.UseCompatibleStateImageBehavior = False
        Me.lvFlds.View = System.Windows.Forms.View.Details
        '
        'chName
        '
        Me.chName.Text = "Name"
        Me.chName.Width = 70
        '
        'chId
        '
        Me.chId.Text = "ID"
        Me.chId.Width = 93
        '
        'chStatus
        '
        Me.chStatus.Text = "Status"
        Me.chStatus.Width = 78
        '
        'chCreatedBy
        '
        Me.chCreatedBy.Text = "Created By"
        Me.chCreatedBy.Width = 82
        '
        'chCreated
        '
        Me.chCreated.Text = "Created"
        Me.chCreated.Width = 86
        '
        'chSize
        '
        Me.chSize.Text = "Size"
        '
        'lblWarning
        '
        Me.lblWarning.Location = New System.Drawing.Point(-6, 0)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(504, 16)
        Me.lblWarning.TabIndex = 10
        Me.lblWarning.Text = "Do you want to Archive the following folders?"
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tpOptions
        '
        Me.tpOptions.Controls.Add(Me.tbName)
        Me.tpOptions.Controls.Add(Me.lblAName)
        Me.tpOptions.Controls.Add(Me.btnPath)
        Me.tpOptions.Controls.Add(Me.tbPath)
        Me.tpOptions.Controls.Add(Me.lblPath)
        Me.tpOptions.Controls.Add(Me.lblMsg)
        Me.tpOptions.Controls.Add(Me.lblArchiveSize)
        Me.tpOptions.Controls.Add(Me.cbArchiveSize)
        Me.tpOptions.Location = New System.Drawing.Point(4, 22)
        Me.tpOptions.Name = "tpOptions"
        Me.tpOptions.Size = New System.Drawing.Size(493, 315)
        Me.tpOptions.TabIndex = 0
        Me.tpOptions.Text = "Options"
        Me.tpOptions.UseVisualStyleBackColor = True
        '
        'btnPath
        '
        Me.btnPath.Location = New System.Drawing.Point(460, 57)
        Me.btnPath.Name = "btnPath"
        Me.btnPath.Size = New System.Drawing.Size(30, 20)
        Me.btnPath.TabIndex = 5
        Me.btnPath.Text = "..."
        Me.btnPath.UseVisualStyleBackColor = True
        '
        'tbPath
        '
        Me.tbPath.Location = New System.Drawing.Point(137, 57)
        Me.tbPath.Name = "tbPath"
        Me.tbPath.Size = New System.Drawing.Size(317, 20)
        Me.tbPath.TabIndex = 4
        '
        'lblPath
        '
        Me.lblPath.AutoSize = True
        Me.lblPath.Location = New System.Drawing.Point(16, 57)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Size = New System.Drawing.Size(29, 13)
        Me.lblPath.TabIndex = 3
        Me.lblPath.Text = "Path"
        '
        'lblMsg
        '
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMsg.Location = New System.Drawing.Point(3, 125)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(487, 190)
        Me.lblMsg.TabIndex = 2
        '
        'lblArchiveSize
        '
        Me.lblArchiveSize.AutoSize = True
        Me.lblArchiveSize.Location = New System.Drawing.Point(16, 23)
        Me.lblArchiveSize.Name = "lblArchiveSize"
        Me.lblArchiveSize.Size = New System.Drawing.Size(115, 13)
        Me.lblArchiveSize.TabIndex = 1
        Me.lblArchiveSize.Text = "Destination Media Size"
        '
        'cbArchiveSize
        '
        Me.cbArchiveSize.FormattingEnabled = True
        Me.cbArchiveSize.Location = New System.Drawing.Point(137, 20)
        Me.cbArchiveSize.Name = "cbArchiveSize"
        Me.cbArchiveSize.Size = New System.Drawing.Size(317, 21)
        Me.cbArchiveSize.TabIndex = 0
        '
        'FBD
        '
        Me.FBD.ShowNewFolderButton = False
        '
        'lblAName
        '
        Me.lblAName.AutoSize = True
        Me.lblAName.Location = New System.Drawing.Point(16, 91)
        Me.lblAName.Name = "lblAName"
        Me.lblAName.Size = New System.Drawing.Size(74, 13)
        Me.lblAName.TabIndex = 6
        Me.lblAName.Text = "Archive Name"
        '
        'tbName
        '
        Me.tbName.Location = New System.Drawing.Point(137, 91)
        Me.tbName.Name = "tbName"
        Me.tbName.Size = New System.Drawing.Size(317, 20)
        Me.tbName.TabIndex = 7
        '
        'frmWarning
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(521, 428)
        Me.Controls.Add(Me.tcArchive)
        Me.Controls.Add(Me.lblF)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblW)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWarning"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.tcArchive.ResumeLayout(False)
        Me.tpFolders.ResumeLayout(False)
        Me.tpOptions.ResumeLayout(False)
        Me.tpOptions.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents tcArchive As System.Windows.Forms.TabControl
    Friend WithEvents tpFolders As System.Windows.Forms.TabPage
    Friend WithEvents lvFlds As System.Windows.Forms.ListView
    Friend WithEvents chName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chId As System.Windows.Forms.ColumnHeader
    Friend WithEvents chStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents chCreatedBy As System.Windows.Forms.ColumnHeader
    Friend WithEvents chCreated As System.Windows.Forms.ColumnHeader
    Friend WithEvents chSize As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents tpOptions As System.Windows.Forms.TabPage
    Friend WithEvents lblArchiveSize As System.Windows.Forms.Label
    Friend WithEvents cbArchiveSize As System.Windows.Forms.ComboBox
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents btnPath As System.Windows.Forms.Button
    Friend WithEvents tbPath As System.Windows.Forms.TextBox
    Friend WithEvents lblPath As System.Windows.Forms.Label
    Friend WithEvents FBD As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents tbName As System.Windows.Forms.TextBox
    Friend WithEvents lblAName As System.Windows.Forms.Label
    Friend WithEvents lblF As System.Windows.Forms.Label
End Class
