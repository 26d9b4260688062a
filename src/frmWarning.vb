''' <summary>
''' Dialog that lists the folders selected in the owner form, totals their sizes, and lets the user
''' choose a destination folder and target media before confirming. On load it copies the owner's
''' selected rows, records each folder's largest document size in FList, and sums the row sizes into
''' VolSize. The saved destination is then read from the current user's registry and passed through
''' the fLocation setter, which compares VolSize with the drive's free space and shows or hides OK.
''' The media combo disables OK when a document exceeds the chosen capacity. The OK button checks
''' the folder, saves it back to the registry and closes with DialogResult.OK.
''' </summary>
Public Class frmWarning
    Private mvar_Location As String
    Dim FreeSpace As Long
    ''' <summary>
    ''' Maps each folder ID to the size of its largest document.
    ''' </summary>
    Dim FList As New Hashtable
    ''' <summary>
    ''' Largest single document across the selected folders, compared with the chosen media
    ''' capacity.
    ''' </summary>
    Dim MaxDocSize As Long = 0
    Dim MaxFldSize As Long = 0
    ''' <summary>
    ''' Sum in bytes of the size column of every selected row.
    ''' </summary>
    Dim VolSize As Long = 0
    Property fLocation() As String
        Get
            fLocation = mvar_Location
        End Get
        Set(ByVal Value As String)
            mvar_Location = Value
            ' The free-space check runs only for an existing folder; for a missing path the
            ' message and OK visibility keep their previous state, but the text box still shows
            ' the value.
            If IO.Directory.Exists(mvar_Location) Then
                Dim DI As New IO.DirectoryInfo(mvar_Location)
                ' The drive comes from the root of the path, so "D:\Backups\Run1" checks drive
                ' "D:\".
                Dim Drive As New IO.DriveInfo(DI.Root.Name)
                FreeSpace = Drive.AvailableFreeSpace
                ' For example, 3 MB of selected folders against 2 MB free hides OK.
                If VolSize > FreeSpace Then
                    btnOK.Visible = False
                    lblMsg.Text = "Not enough of space for this Archive. Please select another destination. "
                Else
                    lblMsg.Text = ""
                    btnOK.Visible = True
                End If
            End If
            tbPath.Text = Value
        End Set
    End Property

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' A missing folder first goes through validation, which offers to create it; the second
        ' check keeps the dialog open if the user declined or creation failed.
        If Not IO.Directory.Exists(fLocation) Then tbPath_Validating(Nothing, Nothing)
        If Not IO.Directory.Exists(fLocation) Then Exit Sub
        ' A trailing backslash lets "volinfo.dbf" be appended directly, so "C:\Arc" becomes
        ' "C:\Arc\"; the assignment reruns the setter.
        If Not fLocation.Substring(fLocation.Length - 1) = "\" Then
            fLocation += "\"
        End If
        Dim Media As ListValue = CType(cbArchiveSize.SelectedItem, ListValue)
        ' A capacity above zero means the path is only a temporary location, and an existing
        ' volinfo.dbf there blocks adding folders.
        If Media.ShortName > 0 Then
            If IO.File.Exists(fLocation + "volinfo.dbf") Then
                MsgBox("You cannot add new folders to existing archive", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
        End If
        Dim RegKey As Microsoft.Win32.RegistryKey
        ' The key is opened writable; if it does not exist, nothing is saved, but the dialog still
        ' returns OK.
        RegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\ExampleVendor\Archive", True)
        If Not RegKey Is Nothing Then
            RegKey.SetValue("Destination", fLocation)
            RegKey.Close()
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub frmWarning_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The owner must be a frmArchive, and each selected row carries an IDLocation in its Tag.
        Dim ParentForm As frmArchive = Me.Owner
        lvFlds.Items.Clear()
        FList.Clear()
        lvFlds.BeginUpdate()
        On Error Resume Next
        Dim lv As ListViewItem
        Dim DocSize As Long
        Dim FldSize As Long
        For Each lv In ParentForm.lvFldsDocs.SelectedItems
            ' A ListViewItem can belong to only one ListView, so a clone is added.
            lvFlds.Items.Add(lv.Clone())
            Dim idl As IDLocation = lv.Tag
            DocSize = MaxDocumentSize(idl.ID, idl.Location)
            FList.Add(idl.ID, DocSize)
            ' Column 5 holds text such as "1.5MB", which becomes 1.5 MB in bytes, to compare with
            ' the free space. An empty or non-numeric value counts as 0.
            FldSize = 0
            If lv.SubItems(5).Text.Replace("MB", "") = "" Then
                FldSize = 0
            Else
                FldSize = CDbl(lv.SubItems(5).Text.Replace("MB", "")) * 1048576
            End If
            VolSize += FldSize
            If MaxDocSize < DocSize Then MaxDocSize = DocSize
            If MaxFldSize < FldSize Then MaxFldSize = FldSize
        Next
        lvFlds.EndUpdate()

        ' The combo is filled before the destination is restored.
        FillSizes()
        Dim RegKey As Microsoft.Win32.RegistryKey
        RegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\ExampleVendor\Archive")
        If Not RegKey Is Nothing Then
            ' Defaults to "c:\" when no value is stored; the assignment runs the free-space check.
            fLocation = RegKey.GetValue("Destination", "c:\")
            RegKey.Close()
        End If
        If fLocation.Substring(fLocation.Length - 1) = "\" Then
            fLocation = fLocation.Substring(0, fLocation.Length - 1)
        End If
        tbPath.Text = fLocation
    End Sub
    ''' <summary>
    ''' Each entry's ShortName holds a capacity in bytes; "Hard Drive" uses 0, which skips the
    ''' capacity and existing-archive checks.
    ''' </summary>
    Sub FillSizes()
        Dim SizeList As New ArrayList
        SizeList.Add(New ListValue("Hard Drive", "0"))
        SizeList.Add(New ListValue("CD", "629145600"))
        SizeList.Add(New ListValue("DVD", "4194304000"))
        SizeList.Add(New ListValue("DVD-DL", "8388608000"))
        SizeList.Add(New ListValue("HI Capacity Disk", "9437184000"))
        Me.cbArchiveSize.DataSource = SizeList
        Me.cbArchiveSize.ValueMember = "ShortName"
        Me.cbArchiveSize.DisplayMember = "LongName"
    End Sub

    Private Sub cbArchiveSize_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbArchiveSize.SelectedIndexChanged
        Dim Media As ListValue = CType(cbArchiveSize.SelectedItem, ListValue)
        If Media Is Nothing Then Exit Sub
        If Media.ShortName > 0 Then
            lblPath.Text = "Temporary Location"
        Else
            lblPath.Text = "Destination path"
        End If
        ' A Hard Drive choice never blocks; any other media disables OK when its capacity is below
        ' MaxDocSize.
        If Media.ShortName > 0 AndAlso Media.ShortName < MaxDocSize Then
            lblMsg.Text = "Some documents is larger than selected media. Documents cannot be splited. Please select larger media"
            btnOK.Enabled = False
        Else
            lblMsg.Text = ""
            ' OK comes back only when a name is present, matching tbName_TextChanged.
            If Not tbName.Text = "" Then btnOK.Enabled = True
        End If
    End Sub

    Private Sub btnPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPath.Click
        FBD.RootFolder = Environment.SpecialFolder.MyComputer
        FBD.ShowNewFolderButton = True
        ' The browser opens at the current destination, and the chosen folder goes through the
        ' setter.
        FBD.SelectedPath = Me.fLocation
        If FBD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.fLocation = FBD.SelectedPath
        End If
    End Sub

    Private Sub tbPath_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPath.TextChanged
    End Sub

    ''' <summary>
    ''' Also called from the OK button with Nothing arguments, so e is never used to cancel.
    ''' </summary>
    Private Sub tbPath_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tbPath.Validating
        Try
            If Not IO.Directory.Exists(tbPath.Text) Then
                Dim Dmsg As MsgBoxResult = MsgBox("This folder """ + tbPath.Text + """ does not exist. Would you like to create this folder.", MsgBoxStyle.YesNo Or MsgBoxStyle.Question)
                If Dmsg = MsgBoxResult.Yes Then
                    ' CreateDirectory also creates missing parent folders; failures raise
                    ' exceptions handled below.
                    Dim dirInfo As IO.DirectoryInfo = IO.Directory.CreateDirectory(tbPath.Text)
                    If dirInfo Is Nothing Then
                        MsgBox("Folder " + tbPath.Text + " cannot be created", MsgBoxStyle.Critical)
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
            Debug.Write(ex.ToString)
        End Try
        ' The path is assigned even when the folder was not created, in which case the setter
        ' skips the free-space check.
        fLocation = tbPath.Text
    End Sub

    Private Sub tbName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbName.TextChanged
        ' OK requires a non-empty archive name.
        If tbName.Text = "" Then
            btnOK.Enabled = False
        Else
            btnOK.Enabled = True
        End If
    End Sub

End Class
