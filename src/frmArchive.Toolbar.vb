Imports System.Security.Permissions
Imports System.Data.SqlClient
Imports System.IO
Imports System.Threading
Imports ADODB
Imports Microsoft.Win32

Partial Public Class frmArchive
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmArchive))
        Me.MainMenu = New System.Windows.Forms.MainMenu(Me.components)
        Me.tbMain = New System.Windows.Forms.ToolBar
        Me.tbbL = New System.Windows.Forms.ToolBarButton
        Me.tbbA = New System.Windows.Forms.ToolBarButton
        Me.tbbLog = New System.Windows.Forms.ToolBarButton
        Me.tbbList = New System.Windows.Forms.ToolBarButton
        Me.SelAll = New System.Windows.Forms.ToolBarButton
        Me.tbbS1 = New System.Windows.Forms.ToolBarButton
        Me.tbbArchive = New System.Windows.Forms.ToolBarButton
        Me.tbbRestore = New System.Windows.Forms.ToolBarButton
        Me.ilToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.ilTreeSmall = New System.Windows.Forms.ImageList(Me.components)
        Me.FBD = New System.Windows.Forms.FolderBrowserDialog
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.SC = New System.Windows.Forms.SplitContainer
        Me.tvVols = New System.Windows.Forms.TreeView
        Me.lvFldsDocs = New System.Windows.Forms.ListView
        Me.chName = New System.Windows.Forms.ColumnHeader
        Me.chId = New System.Windows.Forms.ColumnHeader
        Me.chStatus = New System.Windows.Forms.ColumnHeader
        Me.chCreatedBy = New System.Windows.Forms.ColumnHeader
        Me.chCreated = New System.Windows.Forms.ColumnHeader
        Me.chSize = New System.Windows.Forms.ColumnHeader
        Me.BW = New System.ComponentModel.BackgroundWorker
        Me.SS = New System.Windows.Forms.StatusStrip
        Me.TSPB = New System.Windows.Forms.ToolStripProgressBar
        Me.tFlashDir = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.btnStartOver = New System.Windows.Forms.Button
        Me.lblDirections = New System.Windows.Forms.Label
        Me.SC.Panel1.SuspendLayout()
        Me.SC.Panel2.SuspendLayout()
        Me.SC.SuspendLayout()
        Me.SS.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbMain
        '
        Me.tbMain.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tbMain.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbbL, Me.tbbA, Me.tbbLog, Me.tbbList, Me.SelAll, Me.tbbS1, Me.tbbArchive, Me.tbbRestore})
        Me.tbMain.ButtonSize = New System.Drawing.Size(33, 32)
        Me.tbMain.DropDownArrows = True
        Me.tbMain.ImageList = Me.ilToolbar
        Me.tbMain.Location = New System.Drawing.Point(0, 0)
        Me.tbMain.Name = "tbMain"
        Me.tbMain.ShowToolTips = True
        Me.tbMain.Size = New System.Drawing.Size(652, 60)
        Me.tbMain.TabIndex = 1
        '
        'tbbL
        '
        Me.tbbL.ImageIndex = 8
        Me.tbbL.Name = "tbbL"
        Me.tbbL.Tag = "ARCHIVE"
        Me.tbbL.ToolTipText = "Locate Folder"
        '
        'tbbA
        '
        Me.tbbA.ImageIndex = 7
        Me.tbbA.Name = "tbbA"
        Me.tbbA.Tag = "ARCHIVEADV"
        Me.tbbA.ToolTipText = "Advance Search"
        '
        'tbbLog
        '
        Me.tbbLog.ImageIndex = 6
        Me.tbbLog.Name = "tbbLog"
        Me.tbbLog.Tag = "RESTORE"
        Me.tbbLog.Text = "Archive Log"
        Me.tbbLog.ToolTipText = "List Archive Log"
        '
        'tbbList
        '
        Me.tbbList.ImageIndex = 5
        Me.tbbList.Name = "tbbList"
        Me.tbbList.Tag = "VOLLIST"
        Me.tbbList.Text = "Archive Volume"
        Me.tbbList.ToolTipText = "List Archive from Volume"
        '
        'SelAll
        '
        Me.SelAll.Enabled = False
        Me.SelAll.Name = "SelAll"
        Me.SelAll.Tag = "SELALL"
        Me.SelAll.Text = "All"
        Me.SelAll.ToolTipText = "Select All"
        Me.SelAll.Visible = False
        '
        'tbbS1
        '
        Me.tbbS1.Name = "tbbS1"
        Me.tbbS1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbArchive
        '
        Me.tbbArchive.ImageIndex = 1
        Me.tbbArchive.Name = "tbbArchive"
        Me.tbbArchive.Tag = "nArchive"
        Me.tbbArchive.Text = "Archive"
        Me.tbbArchive.ToolTipText = "Archive to Volume"
        '
        'tbbRestore
        '
        Me.tbbRestore.ImageIndex = 3
        Me.tbbRestore.Name = "tbbRestore"
        Me.tbbRestore.Tag = "nRestore"
        Me.tbbRestore.Text = "Restore"
        Me.tbbRestore.ToolTipText = "Restore from Volume"
        '
        'ilToolbar
        '
        Me.ilToolbar.ImageStream = CType(resources.GetObject("ilToolbar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilToolbar.TransparentColor = System.Drawing.Color.Transparent
        Me.ilToolbar.Images.SetKeyName(0, "")
        Me.ilToolbar.Images.SetKeyName(1, "")
        Me.ilToolbar.Images.SetKeyName(2, "")
        Me.ilToolbar.Images.SetKeyName(3, "")
        Me.ilToolbar.Images.SetKeyName(4, "")
        Me.ilToolbar.Images.SetKeyName(5, "")
        Me.ilToolbar.Images.SetKeyName(6, "")
        Me.ilToolbar.Images.SetKeyName(7, "")
        Me.ilToolbar.Images.SetKeyName(8, "")
        '
        'ilTreeSmall
        '
        Me.ilTreeSmall.ImageStream = CType(resources.GetObject("ilTreeSmall.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilTreeSmall.TransparentColor = System.Drawing.Color.Transparent
        Me.ilTreeSmall.Images.SetKeyName(0, "")
        Me.ilTreeSmall.Images.SetKeyName(1, "")
        Me.ilTreeSmall.Images.SetKeyName(2, "")
        Me.ilTreeSmall.Images.SetKeyName(3, "")
        Me.ilTreeSmall.Images.SetKeyName(4, "")
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(480, 420)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(80, 24)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Visible = False
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(568, 420)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(80, 24)
        Me.btnClose.TabIndex = 5
        Me.btnClose.Text = "Close"
        '
        'SC
        '
        Me.SC.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SC.Location = New System.Drawing.Point(4, 63)
        Me.SC.Name = "SC"
        '
        'SC.Panel1
        '
        Me.SC.Panel1.Controls.Add(Me.tvVols)
        '
        'SC.Panel2
        '
        Me.SC.Panel2.Controls.Add(Me.lvFldsDocs)
        Me.SC.Size = New System.Drawing.Size(648, 352)
        Me.SC.SplitterDistance = 216
        Me.SC.TabIndex = 7
        '
        'tvVols
        '
        Me.tvVols.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvVols.HideSelection = False
        Me.tvVols.Location = New System.Drawing.Point(0, 0)
        Me.tvVols.Name = "tvVols"
        Me.tvVols.Size = New System.Drawing.Size(216, 352)
        Me.tvVols.TabIndex = 3
        '
        'lvFldsDocs
        '
        Me.lvFldsDocs.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, Me.chId, Me.chStatus, Me.chCreatedBy, Me.chCreated, Me.chSize})
        Me.lvFldsDocs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvFldsDocs.FullRowSelect = True
        Me.lvFldsDocs.HideSelection = False
        Me.lvFldsDocs.Location = New System.Drawing.Point(0, 0)
        Me.lvFldsDocs.Name = "lvFldsDocs"
        Me.lvFldsDocs.Size = New System.Drawing.Size(428, 352)
        Me.lvFldsDocs.TabIndex = 7
        Me.lvFldsDocs.UseCompatibleStateImageBehavior = False
        Me.lvFldsDocs.View = System.Windows.Forms.View.Details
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
        'SS
        '
        Me.SS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSPB})
        Me.SS.Location = New System.Drawing.Point(0, 453)
        Me.SS.Name = "SS"
        Me.SS.Size = New System.Drawing.Size(652, 22)
        Me.SS.TabIndex = 8
        '
        'TSPB
        '
        Me.TSPB.Name = "TSPB"
        Me.TSPB.Size = New System.Drawing.Size(100, 16)
        '
        'tFlashDir
        '
        Me.tFlashDir.Enabled = True
        Me.tFlashDir.Interval = 700
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnStartOver)
        Me.GroupBox1.Controls.Add(Me.lblDirections)
        Me.GroupBox1.Location = New System.Drawing.Point(224, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(424, 45)
        Me.GroupBox1.TabIndex = 11
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Directions"
        '
        'btnStartOver
        '
        Me.btnStartOver.Location = New System.Drawing.Point(341, 13)
        Me.btnStartOver.Name = "btnStartOver"
        Me.btnStartOver.Size = New System.Drawing.Size(75, 23)
        Me.btnStartOver.TabIndex = 11
        Me.btnStartOver.Text = "Start Over"
        Me.btnStartOver.UseVisualStyleBackColor = True
        '
        'lblDirections
        '
        Me.lblDirections.AutoSize = True
        Me.lblDirections.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDirections.Location = New System.Drawing.Point(6, 18)
        Me.lblDirections.Name = "lblDirections"
        Me.lblDirections.Size = New System.Drawing.Size(263, 13)
        Me.lblDirections.TabIndex = 10
        Me.lblDirections.Text = "'Archive to volume' or 'Restore from volume'?"
        '
        'frmArchive
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(652, 475)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.SS)
        Me.Controls.Add(Me.SC)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.tbMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu
        Me.Name = "frmArchive"
        Me.Text = "Archive"
        Me.SC.Panel1.ResumeLayout(False)
        Me.SC.Panel2.ResumeLayout(False)
        Me.SC.ResumeLayout(False)
        Me.SS.ResumeLayout(False)
        Me.SS.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' Declared WithEvents, so any method in the class can handle this form's events with a Handles
    ''' clause on frAdvFilter.
    ''' </summary>
    Private WithEvents frAdvFilter As SearchForm

    ''' <summary>
    ''' Typed Object and set without checks. After ShowVolFldList lists the archive log, reading it
    ''' returns the FilterOrder built there; a later write replaces that object.
    ''' </summary>
    Public Property FOrder As Object
        Get
            Return Me.mvar_FOrder
        End Get
        Set(ByVal value As Object)
            Me.mvar_FOrder = value
        End Set
    End Property

    ''' <summary>
    ''' Every toolbar button is dispatched on its Tag string, so a Tag edited in the designer must
    ''' match a Case below. Any click stops the directions flash timer.
    ''' </summary>
    Private Sub tbMain_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbMain.ButtonClick

        ' The label is forced visible here because the timer is stopped, so the directions stay
        ' readable whatever visibility the label had at that moment.
        tFlashDir.Enabled = False
        lblDirections.Visible = True
        ' A Tag of Nothing converts to "" and matches no Case, so a click on such a button only
        ' stops the timer. The Cases are exact strings: "nArchive" and "ARCHIVE" are different
        ' buttons.
        Select Case CStr(e.Button.Tag)
            Case "VOLLIST"

                ' Both views are cleared before the folder dialog opens, so cancelling the dialog
                ' leaves them empty rather than showing the previous mode's data.
                lvFldsDocs.Items.Clear()
                tvVols.Nodes.Clear()

                ' OK stays hidden and disabled until a volume has been chosen.
                btnOK.Visible = False
                btnOK.Enabled = False

                Dim frPath As frmPathAdv, LastArchivePath As String = ""
                ' If the key is missing, LastArchivePath stays "" and the dialog opens with no
                ' preselected path. If the key exists without the value, "c:\" is used.
                Dim RegKey = Registry.CurrentUser.OpenSubKey("Software\Second Opinion\Archive")
                If Not RegKey Is Nothing Then
                    LastArchivePath = RegKey.GetValue("LastArchiveLocation", "c:\")
                    RegKey.Close()
                End If

                ' A fresh dialog is built on every click and disposed on both the OK and cancel
                ' paths below.
                frPath = New frmPathAdv
                frPath.FBD.RootFolder = Environment.SpecialFolder.MyComputer
                frPath.FBD.ShowNewFolderButton = False
                frPath.FBD.SelectedPath = LastArchivePath
                frPath.lblMsg.Text = "Insert the volume into:"
                ' The path comes from the dialog's text box, not from FBD.SelectedPath, so a path
                ' the user typed is used as entered.
                If frPath.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    ' The text is copied out before Dispose, because the dialog's controls should
                    ' not be read once it is disposed.
                    Dim Path As String = frPath.tbPath.Text
                    frPath.Dispose()

                    ' Keeps a trailing backslash so the stored location and the catalogue path
                    ' have the same form, e.g. "D:\Vol" becomes "D:\Vol\".
                    If Path.Substring(Path.Length - 1) <> "\" Then Path &= "\"
                    ' Opened for writing, but OpenSubKey does not create the key, so the location
                    ' is only remembered when the key already exists.
                    RegKey = Registry.CurrentUser.OpenSubKey("Software\Second Opinion\Archive", True)
                    If Not RegKey Is Nothing Then
                        RegKey.SetValue("LastArchiveLocation", Path)
                        RegKey.Close()
                    End If

                    ' Columns are rebuilt on every mode change because the log view uses only Name
                    ' and ID.
                    lvFldsDocs.Columns.Clear()
                    ' The same ColumnHeader objects are reused in every mode. Clearing first
                    ' ensures each header is in the collection only once.
                    lvFldsDocs.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, _
                                               Me.chId, _
                                               Me.chStatus, _
                                               Me.chCreatedBy, _
                                               Me.chCreated, _
                                               Me.chSize})
                    ' This overload reads the catalogue from the chosen folder rather than from
                    ' the application database.
                    ShowVolList(Path)
                    ' In every branch btnOK.Tag and btnOK.Text are set as a pair,
                    ' "RESTORE"/"Restore" or "ARCHIVE"/"Archive".
                    btnOK.Tag = "RESTORE"
                    btnOK.Text = "Restore"
                    ' OK is shown but stays disabled from the step above until something else
                    ' enables it.
                    btnOK.Visible = True
                    ' tvVols.Tag records where the tree came from, "VOL", "LOG" or Nothing, and
                    ' matches the VType cases in ShowVolFldList.
                    tvVols.Tag = "VOL"
                    ' ShowVolList swallows its errors, so an empty tree is the only sign that the
                    ' volume could not be read.
                    If tvVols.Nodes.Count > 0 Then
                        lblDirections.Text = "Select the patient folders to restore, then click 'Restore'"
                    Else
                        lblDirections.Text = "Unable to locate volume, try again"
                    End If
                Else
                    frPath.Dispose()
                End If

            ' This is the Archive Log button. It lists the volumes recorded in the application
            ' database instead of reading a volume's own catalogue.
            Case "RESTORE"

                lvFldsDocs.Items.Clear()
                tvVols.Nodes.Clear()

                ' After these steps OK is visible and, as before, still disabled.
                btnOK.Visible = False
                btnOK.Enabled = False
                btnOK.Tag = "RESTORE"
                btnOK.Text = "Restore"
                btnOK.Visible = True

                lvFldsDocs.Columns.Clear()
                lvFldsDocs.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, _
                                           Me.chId})
                ' This overload adds the "All" node before it queries. For example, an empty
                ' ARCVOL table still gives one node, so Count is 0 only when its Catch cleared the
                ' tree.
                ShowVolList()
                ' "LOG" makes ShowVolFldList query ARCDAT in the application database.
                tvVols.Tag = "LOG"

                If tvVols.Nodes.Count > 0 Then
                    lblDirections.Text = "Select the patient folders to restore, then click 'Restore'"
                Else
                    lblDirections.Text = "Unable to locate log, try again"
                End If

            ' Locate Folder differs from ARCHIVEADV only in passing 0 instead of 1 to
            ' ShowFoldersList. Neither branch changes lblDirections, so the previous text remains.
            Case "ARCHIVE"

                lvFldsDocs.Items.Clear()
                tvVols.Nodes.Clear()

                ' The sequence leaves OK visible with the Archive caption and disabled.
                btnOK.Visible = False
                btnOK.Enabled = False
                btnOK.Tag = "ARCHIVE"
                btnOK.Text = "Archive"
                btnOK.Visible = True
                btnOK.Enabled = False
                ' SelAll stays disabled in archive mode.
                SelAll.Enabled = False

                ' A Nothing tag matches neither VType case in ShowVolFldList, so the archive views
                ' never reach the log or volume listings.
                tvVols.Tag = Nothing

                lvFldsDocs.Columns.Clear()
                lvFldsDocs.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, _
                                           Me.chId, _
                                           Me.chStatus, _
                                           Me.chCreatedBy, _
                                           Me.chCreated, _
                                           Me.chSize})
                ShowFoldersList(0)

            ' This is the same reset as "ARCHIVE"; only the ShowFoldersList argument differs.
            Case "ARCHIVEADV"
                lvFldsDocs.Items.Clear()
                tvVols.Nodes.Clear()

                btnOK.Visible = False
                btnOK.Enabled = False
                btnOK.Tag = "ARCHIVE"
                btnOK.Text = "Archive"
                btnOK.Visible = True
                btnOK.Enabled = False
                SelAll.Enabled = False

                tvVols.Tag = Nothing

                lvFldsDocs.Columns.Clear()
                lvFldsDocs.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, _
                                           Me.chId, _
                                           Me.chStatus, _
                                           Me.chCreatedBy, _
                                           Me.chCreated, _
                                           Me.chSize})
                ShowFoldersList(1)

            ' This is the Archive button. Unlike "ARCHIVE", it does not touch SelAll, and it
            ' reports success or failure in lblDirections.
            Case "nArchive"
                lvFldsDocs.Items.Clear()
                tvVols.Nodes.Clear()

                btnOK.Visible = False
                btnOK.Enabled = False
                btnOK.Tag = "ARCHIVE"
                btnOK.Text = "Archive"
                btnOK.Visible = True
                btnOK.Enabled = False

                tvVols.Tag = Nothing

                lvFldsDocs.Columns.Clear()
                lvFldsDocs.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, _
                                           Me.chId, _
                                           Me.chStatus, _
                                           Me.chCreatedBy, _
                                           Me.chCreated, _
                                           Me.chSize})
                ShowFoldersList(0)

                ' Success is judged on the list view, not the tree. With zero items the Archive
                ' and Restore buttons stay visible so the user can try again.
                If lvFldsDocs.Items.Count > 0 Then
                    lblDirections.Text = "Select the patient folders to archive, then click 'Archive'"
                    ' Archive and Restore are hidden once a mode is chosen.
                    tbbArchive.Visible = False
                    tbbRestore.Visible = False
                    ' tbbL and tbbA are Locate Folder and Advance Search, the two archive searches.
                    tbbL.Visible = True
                    tbbA.Visible = True
                    ' This restores the 60-pixel height that the designer gives the toolbar.
                    tbMain.Height = 60
                Else
                    lblDirections.Text = "No patient folders found to archive, try again"
                End If

            ' Unlike the other cases, this one clears neither view and does not touch btnOK; it
            ' only swaps which buttons are offered.
            Case "nRestore"
                lblDirections.Text = "Restore from 'Archive Log' or from 'Archive Volume'?"
                tbbArchive.Visible = False
                tbbRestore.Visible = False
                ' tbbLog and tbbList are Archive Log and Archive Volume, the two restore sources.
                tbbLog.Visible = True
                tbbList.Visible = True

        End Select

    End Sub

    ''' <summary>
    ''' Lists the volumes recorded in ARCVOL, with an "All" node first. Any error ends the listing
    ''' and clears the tree.
    ''' </summary>
    Private Sub ShowVolList()
        ' A new command is created on each call, so no parameters are left over from earlier
        ' queries.
        Dim cmd As New ADODB.CommandClass, rs As Recordset, trn As TreeNode, _
            VolLocation As String = "", tnVol As TreeNode, Log As String = ""

        Try
            ' This uses the application's shared connection, which this method never opens or
            ' closes.
            cmd.ActiveConnection = g_ManagerApplication.DB_Connection
            ' The "All" node is added before the query. If anything later throws, the Catch
            ' removes this node along with the rest.
            tnVol = tvVols.Nodes.Add("All")
            ' "ALL" is the ID that ShowVolFldList checks to list every volume in the log.
            tnVol.Tag = New IDLocation("ALL", "")
            cmd.CommandText = "select * from ARCVOL"
            rs = cmd.Execute()

            While Not rs.EOF
                VolLocation = ""
                Log = ""
                ' The node key is the trimmed VOL_ID. The text joins the three fields with ", ";
                ' for example, DESCRIPT "Q1", VOL_NAME "V1" and VOL_SET "A" give "Q1, V1, A".
                tnVol = tvVols.Nodes.Add(rs.Fields("VOL_ID").Value.ToString.Trim, StrNull(rs.Fields("DESCRIPT").Value) & ", " & StrNull(rs.Fields("VOL_NAME").Value) & ", " & StrNull(rs.Fields("VOL_SET").Value))
                VolLocation = StrNull(rs.Fields("LOCATION").Value)
                ' Log is a file name only; it is resolved under DocPath & "logs\" below.
                Log = StrNull(rs.Fields("LOGPATH").Value)
                ' The tag keeps VOL_ID as returned, without the trimming applied to the node key
                ' above.
                tnVol.Tag = New IDLocation(CType(rs.Fields("VOL_ID").Value, String), VolLocation)

                trn = tnVol.Nodes.Add("Created by: " & StrNull(rs.Fields("USR_NM").Value))
                ' Child nodes share the volume's tag, so selecting any detail line selects that
                ' volume.
                trn.Tag = tnVol.Tag
                ' DATE and TIME are each passed through StrNull and joined with one space.
                trn = tnVol.Nodes.Add("Date: " & StrNull(rs.Fields("DATE").Value) & " " & StrNull(rs.Fields("TIME").Value))
                trn.Tag = tnVol.Tag

                ' A missing location folder or log file is shown in red but still listed, so the
                ' volume can be identified.
                If Directory.Exists(VolLocation) Then
                    ' Both branches add the same text and tag; only the red colour marks a missing
                    ' folder.
                    trn = tnVol.Nodes.Add("Locate: " & VolLocation)
                    trn.Tag = tnVol.Tag
                Else
                    trn = tnVol.Nodes.Add("Locate: " & VolLocation)
                    trn.ForeColor = Color.Red
                    trn.Tag = tnVol.Tag
                End If

                ' An empty LOGPATH makes this test the logs folder path itself. File.Exists
                ' returns False for that, so the line shows "Log: " in red.
                If File.Exists(DocPath & "logs\" & Log) Then
                    trn = tnVol.Nodes.Add("Log: " & Log)
                    trn.Tag = tnVol.Tag
                Else
                    trn = tnVol.Nodes.Add("Log: " & Log)
                    trn.ForeColor = Color.Red
                    trn.Tag = tnVol.Tag
                End If

                ' Without this advance the While loop would never reach EOF.
                rs.MoveNext()
            End While
            rs.Close()

        Catch ex As Exception
            ' A log that cannot be read leaves no node, so the caller reports it.
            tvVols.Nodes.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Reads the VOLINFO table of the volume's own catalogue, treating the chosen folder as a
    ''' FoxPro free-table directory. Deleted=Yes hides deleted records and Exclusive=No leaves the
    ''' tables shareable.
    ''' </summary>
    Private Sub ShowVolList(ByVal Path As String)
        ' This uses its own connection to the chosen folder, separate from the shared application
        ' connection, and closes it after reading.
        Dim Cmd As New ADODB.CommandClass, Rs As Recordset, cn As ADODB.Connection, trn As TreeNode
        ' Unlike the no-argument overload, this one does not clear the tree on error, so nodes
        ' added before a failure remain.
        Try

            cn = New ADODB.Connection
            cn.Open("Driver={Microsoft Visual FoxPro Driver};UID=;PWD=;SourceDB=" & Path & ";SourceType=DBF;Exclusive=No;BackgroundFetch=Yes;Collate=Machine;Null=No;Deleted=Yes;")
            Cmd.ActiveConnection = cn
            Cmd.CommandText = "select * from VOLINFO"
            Rs = Cmd.Execute()
            While Not Rs.EOF
                ' The node key here is VOL_ID as returned, untrimmed. The text uses the same
                ' "DESCRIPT, VOL_NAME, VOL_SET" format as the log listing.
                trn = tvVols.Nodes.Add(CType(Rs.Fields("VOL_ID").Value, String), StrNull(Rs.Fields("DESCRIPT").Value) & ", " & StrNull(Rs.Fields("VOL_NAME").Value) & ", " & StrNull(Rs.Fields("VOL_SET").Value))
                ' The location is the folder the user picked, not one stored in the catalogue, so
                ' a moved volume can still be read.
                trn.Tag = New IDLocation(CType(Rs.Fields("VOL_ID").Value, String), Path)
                ' These detail lines get no Tag, unlike the log listing where children share the
                ' volume's tag, so only the volume node itself carries an IDLocation.
                trn.Nodes.Add("Created by: " & StrNull(Rs.Fields("USR_NM").Value))
                trn.Nodes.Add("Date: " & StrNull(Rs.Fields("DATE").Value) & " " & StrNull(Rs.Fields("TIME").Value))
                trn.Nodes.Add("Locate: " & Path)
                Rs.MoveNext()
            End While
            Rs.Close()
            cn.Close()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on VType. "VOL" hands the location and ID to ShowFldList; "LOG" queries ARCDAT in
    ''' the application database and fills the list through FillArcFolders. Any other value does
    ''' nothing, and errors are shown in a message box.
    ''' </summary>
    Private Sub ShowVolFldList(ByVal idl As IDLocation, ByVal VType As String)
        Dim cmd As New ADODB.CommandClass, rs As Recordset
        Try

            Select Case VType
                Case "VOL"
                    ' ShowFldList takes the location first and the ID second.
                    ShowFldList(idl.Location, idl.ID)

                Case "LOG"
                    lvFldsDocs.Items.Clear()
                    ' OK is disabled while the list is rebuilt, so an action cannot run against
                    ' the cleared view.
                    btnOK.Enabled = False
                    ' The folder list draws its icons from the same small image list as the tree.
                    lvFldsDocs.SmallImageList = ilTreeSmall
                    cmd.ActiveConnection = g_ManagerApplication.DB_Connection
                    If idl.ID = "ALL" Then
                        ' With "All", rows are grouped by VOL_ID; one volume's rows are grouped by
                        ' FLD_ID.
                        cmd.CommandText = "select * from ARCDAT group by VOL_ID"
                    Else
                        ' VOL_ID is passed as a 24-character adChar parameter, bound to the ?
                        ' placeholder.
                        cmd.Parameters.Append(cmd.CreateParameter("VOL_ID", ADODB.DataTypeEnum.adChar, ParameterDirectionEnum.adParamInput, 24, idl.ID))
                        cmd.CommandText = "select * from ARCDAT where VOL_ID=? group by FLD_ID"
                    End If

                    ' Execute binds the single appended parameter; the "ALL" query has no
                    ' placeholder and no parameter.
                    rs = cmd.Execute()
                    ' The command and its text are kept in mvar_FOrder, exposed through FOrder,
                    ' before FillArcFolders runs.
                    mvar_FOrder = New FilterOrder(cmd, "", cmd.CommandText)

                    FillArcFolders()
            End Select

        Catch ex As Exception
            ' By this point the list may already have been cleared, so an error leaves it empty
            ' with OK disabled.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
