<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SearchForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lvFields As System.Windows.Forms.ListView
    Friend WithEvents cbTables As System.Windows.Forms.ComboBox
    Friend WithEvents tBound As System.Windows.Forms.Timer
    Friend WithEvents Field As System.Windows.Forms.ColumnHeader
    Friend WithEvents what As System.Windows.Forms.ColumnHeader
    Friend WithEvents Value As System.Windows.Forms.ColumnHeader
    Friend WithEvents cbFields As System.Windows.Forms.ComboBox
    Friend WithEvents cbCond As System.Windows.Forms.ComboBox
    Friend WithEvents tbValue As System.Windows.Forms.TextBox
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents lvResult As System.Windows.Forms.ListView
    Friend WithEvents Description As System.Windows.Forms.ColumnHeader
    Friend WithEvents VisualID As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents Status As System.Windows.Forms.ColumnHeader
    Friend WithEvents Createby As System.Windows.Forms.ColumnHeader
    Friend WithEvents il As System.Windows.Forms.ImageList
    Friend WithEvents cbbValue As System.Windows.Forms.ComboBox
    Friend WithEvents cbFldSize As System.Windows.Forms.CheckBox
    Friend WithEvents Created_ As System.Windows.Forms.ColumnHeader

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SearchForm))
        Me.lvFields = New System.Windows.Forms.ListView
        Me.Field = New System.Windows.Forms.ColumnHeader
        Me.what = New System.Windows.Forms.ColumnHeader
        Me.Value = New System.Windows.Forms.ColumnHeader
        Me.cbTables = New System.Windows.Forms.ComboBox
        Me.tBound = New System.Windows.Forms.Timer(Me.components)
        Me.cbFields = New System.Windows.Forms.ComboBox
        Me.cbCond = New System.Windows.Forms.ComboBox
        Me.tbValue = New System.Windows.Forms.TextBox
        Me.btnSearch = New System.Windows.Forms.Button
        Me.il = New System.Windows.Forms.ImageList(Me.components)
        Me.lvResult = New System.Windows.Forms.ListView
        Me.Description = New System.Windows.Forms.ColumnHeader
        Me.VisualID = New System.Windows.Forms.ColumnHeader
        Me.Status = New System.Windows.Forms.ColumnHeader
        Me.Createby = New System.Windows.Forms.ColumnHeader
        Me.Created_ = New System.Windows.Forms.ColumnHeader
        Me.btnBack = New System.Windows.Forms.Button
        Me.btnOpen = New System.Windows.Forms.Button
        Me.cbbValue = New System.Windows.Forms.ComboBox
        Me.cbFldSize = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'lvFields
        '
        Me.lvFields.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvFields.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Field, Me.what, Me.Value})
        Me.lvFields.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvFields.FullRowSelect = True
        Me.lvFields.HideSelection = False
        Me.lvFields.Location = New System.Drawing.Point(16, 44)
        Me.lvFields.MultiSelect = False
        Me.lvFields.Name = "lvFields"
        Me.lvFields.Size = New System.Drawing.Size(604, 416)
        Me.lvFields.TabIndex = 0
        Me.lvFields.UseCompatibleStateImageBehavior = False
        Me.lvFields.View = System.Windows.Forms.View.Details
        '
        'Field
        '
        Me.Field.Text = "Field"
        Me.Field.Width = 192
        '
        'what
        '
        Me.what.Text = ""
        Me.what.Width = 139
        '
        'Value
        '
        Me.Value.Text = "Value"
        Me.Value.Width = 268
        '
        'cbTables
        '
        Me.cbTables.Location = New System.Drawing.Point(16, 8)
        Me.cbTables.Name = "cbTables"
        Me.cbTables.Size = New System.Drawing.Size(312, 21)
        Me.cbTables.TabIndex = 1
        '
        'cbFields
        '
        Me.cbFields.Location = New System.Drawing.Point(240, 256)
        Me.cbFields.Name = "cbFields"
        Me.cbFields.Size = New System.Drawing.Size(152, 21)
        Me.cbFields.TabIndex = 4
        Me.cbFields.Text = "Field"
        Me.cbFields.Visible = False
        '
        'cbCond
        '
        Me.cbCond.Location = New System.Drawing.Point(244, 288)
        Me.cbCond.Name = "cbCond"
        Me.cbCond.Size = New System.Drawing.Size(148, 21)
        Me.cbCond.TabIndex = 5
        Me.cbCond.Text = "Cond"
        Me.cbCond.Visible = False
        '
        'tbValue
        '
        Me.tbValue.Location = New System.Drawing.Point(244, 332)
        Me.tbValue.Name = "tbValue"
        Me.tbValue.Size = New System.Drawing.Size(144, 20)
        Me.tbValue.TabIndex = 6
        Me.tbValue.Visible = False
        '
        'btnSearch
        '
        Me.btnSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearch.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSearch.ImageIndex = 2
        Me.btnSearch.ImageList = Me.il
        Me.btnSearch.Location = New System.Drawing.Point(532, 468)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(84, 28)
        Me.btnSearch.TabIndex = 7
        Me.btnSearch.Text = "Search"
        '
        'il
        '
        Me.il.ImageStream = CType(resources.GetObject("il.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.il.TransparentColor = System.Drawing.Color.Transparent
        Me.il.Images.SetKeyName(0, "")
        Me.il.Images.SetKeyName(1, "")
        Me.il.Images.SetKeyName(2, "")
        '
        'lvResult
        '
        Me.lvResult.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvResult.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Description, Me.VisualID, Me.Status, Me.Createby, Me.Created_})
        Me.lvResult.FullRowSelect = True
        Me.lvResult.GridLines = True
        Me.lvResult.Location = New System.Drawing.Point(12, 368)
        Me.lvResult.Name = "lvResult"
        Me.lvResult.Size = New System.Drawing.Size(608, 92)
        Me.lvResult.TabIndex = 8
        Me.lvResult.UseCompatibleStateImageBehavior = False
        Me.lvResult.View = System.Windows.Forms.View.Details
        Me.lvResult.Visible = False
        '
        'Description
        '
        Me.Description.Text = "Description"
        Me.Description.Width = 248
        '
        'VisualID
        '
        Me.VisualID.Text = "Visual ID"
        Me.VisualID.Width = 91
        '
        'Status
        '
        Me.Status.Text = "Status"
        Me.Status.Width = 93
        '
        'Createby
        '
        Me.Createby.Text = "Created By"
        Me.Createby.Width = 87
        '
        'Created_
        '
        Me.Created_.Text = "Created"
        Me.Created_.Width = 84
        '
        'btnBack
        '
        Me.btnBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBack.Location = New System.Drawing.Point(440, 468)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(80, 28)
        Me.btnBack.TabIndex = 9
        Me.btnBack.Text = "Back"
        Me.btnBack.Visible = False
        '
        'btnOpen
        '
        Me.btnOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOpen.Location = New System.Drawing.Point(320, 468)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(76, 28)
        Me.btnOpen.TabIndex = 10
        Me.btnOpen.Text = "Open"
        Me.btnOpen.Visible = False
        '
        'cbbValue
        '
        Me.cbbValue.Location = New System.Drawing.Point(396, 332)
        Me.cbbValue.Name = "cbbValue"
        Me.cbbValue.Size = New System.Drawing.Size(148, 21)
        Me.cbbValue.TabIndex = 12
        Me.cbbValue.Text = "Bool Val"
        Me.cbbValue.Visible = False
        '
        'cbFldSize
        '
        Me.cbFldSize.AutoSize = True
        Me.cbFldSize.Checked = True
        Me.cbFldSize.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbFldSize.Location = New System.Drawing.Point(508, 12)
        Me.cbFldSize.Name = "cbFldSize"
        Me.cbFldSize.Size = New System.Drawing.Size(108, 17)
        Me.cbFldSize.TabIndex = 13
        Me.cbFldSize.Text = "Show Folder Size"
        Me.cbFldSize.UseVisualStyleBackColor = True
        '
        'SearchForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(632, 502)
        Me.Controls.Add(Me.cbFldSize)
        Me.Controls.Add(Me.cbbValue)
        Me.Controls.Add(Me.btnOpen)
        Me.Controls.Add(Me.btnBack)
        Me.Controls.Add(Me.lvResult)
        Me.Controls.Add(Me.btnSearch)
        Me.Controls.Add(Me.tbValue)
        Me.Controls.Add(Me.cbCond)
        Me.Controls.Add(Me.cbFields)
        Me.Controls.Add(Me.cbTables)
        Me.Controls.Add(Me.lvFields)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "SearchForm"
        Me.Text = "Search"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
