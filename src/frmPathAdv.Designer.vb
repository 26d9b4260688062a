<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPathAdv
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPathAdv))
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.lblMsg = New System.Windows.Forms.Label
        Me.tbPath = New System.Windows.Forms.TextBox
        Me.tvDir = New System.Windows.Forms.TreeView
        Me.iList = New System.Windows.Forms.ImageList(Me.components)
        Me.FBD = New System.Windows.Forms.FolderBrowserDialog
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Enabled = False
        Me.btnOK.Location = New System.Drawing.Point(251, 255)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(72, 24)
        Me.btnOK.TabIndex = 9
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(331, 255)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(72, 24)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.Text = "Cancel"
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(411, 255)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(72, 24)
        Me.btnBrowse.TabIndex = 7
        Me.btnBrowse.Text = "Browse"
        '
        'lblMsg
        '
        Me.lblMsg.Location = New System.Drawing.Point(12, 9)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(472, 48)
        Me.lblMsg.TabIndex = 6
        '
        'tbPath
        '
        Me.tbPath.Location = New System.Drawing.Point(8, 60)
        Me.tbPath.Name = "tbPath"
        Me.tbPath.Size = New System.Drawing.Size(476, 20)
        Me.tbPath.TabIndex = 5
        '
        'tvDir
        '
        Me.tvDir.ImageIndex = 0
        Me.tvDir.ImageList = Me.iList
        Me.tvDir.Location = New System.Drawing.Point(8, 86)
        Me.tvDir.Name = "tvDir"
        Me.tvDir.SelectedImageIndex = 0
        Me.tvDir.Size = New System.Drawing.Size(476, 163)
        Me.tvDir.TabIndex = 10
        '
        'iList
        '
        Me.iList.ImageStream = CType(resources.GetObject("iList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.iList.TransparentColor = System.Drawing.Color.Transparent
        Me.iList.Images.SetKeyName(0, "AAJ.ico")
        Me.iList.Images.SetKeyName(1, "REFBARH.ICO")
        '
        'FBD
        '
        Me.FBD.Description = "Browse for Archive"
        Me.FBD.ShowNewFolderButton = False
        '
        'frmPathAdv
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(495, 291)
        Me.Controls.Add(Me.tvDir)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.tbPath)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPathAdv"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents tbPath As System.Windows.Forms.TextBox
    Friend WithEvents tvDir As System.Windows.Forms.TreeView
    Friend WithEvents FBD As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents iList As System.Windows.Forms.ImageList
End Class
