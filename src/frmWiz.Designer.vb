<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWiz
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.btnRestore = New System.Windows.Forms.Button
        Me.btnArchive = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.btnVolList = New System.Windows.Forms.Button
        Me.btnFullList = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnRestore)
        Me.GroupBox1.Controls.Add(Me.btnArchive)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(139, 219)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Actions"
        '
        'btnRestore
        '
        Me.btnRestore.Location = New System.Drawing.Point(22, 128)
        Me.btnRestore.Name = "btnRestore"
        Me.btnRestore.Size = New System.Drawing.Size(92, 68)
        Me.btnRestore.TabIndex = 3
        Me.btnRestore.Text = "Restore"
        Me.btnRestore.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnRestore.UseVisualStyleBackColor = True
        '
        'btnArchive
        '
        Me.btnArchive.Location = New System.Drawing.Point(22, 19)
        Me.btnArchive.Name = "btnArchive"
        Me.btnArchive.Size = New System.Drawing.Size(92, 68)
        Me.btnArchive.TabIndex = 2
        Me.btnArchive.Text = "Archive"
        Me.btnArchive.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnArchive.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnVolList)
        Me.GroupBox2.Controls.Add(Me.btnFullList)
        Me.GroupBox2.Location = New System.Drawing.Point(177, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(139, 219)
        Me.GroupBox2.TabIndex = 13
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Information"
        '
        'btnVolList
        '
        Me.btnVolList.Location = New System.Drawing.Point(22, 19)
        Me.btnVolList.Name = "btnVolList"
        Me.btnVolList.Size = New System.Drawing.Size(92, 68)
        Me.btnVolList.TabIndex = 3
        Me.btnVolList.Text = "Volume Archive List"
        Me.btnVolList.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnVolList.UseVisualStyleBackColor = True
        '
        'btnFullList
        '
        Me.btnFullList.Location = New System.Drawing.Point(22, 128)
        Me.btnFullList.Name = "btnFullList"
        Me.btnFullList.Size = New System.Drawing.Size(92, 68)
        Me.btnFullList.TabIndex = 2
        Me.btnFullList.Text = "Full Archive List"
        Me.btnFullList.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnFullList.UseVisualStyleBackColor = True
        '
        'frmWiz
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(334, 244)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "frmWiz"
        Me.Text = "Archive"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnRestore As System.Windows.Forms.Button
    Friend WithEvents btnArchive As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnVolList As System.Windows.Forms.Button
    Friend WithEvents btnFullList As System.Windows.Forms.Button
End Class
