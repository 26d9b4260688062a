' Lets the user choose an archive folder by typing a path, browsing with FBD, or picking a node in
' a tree of subfolders. FBD.ShowNewFolderButton acts as the mode: when off, only a complete
' archive is accepted; when on, any folder is accepted and a missing one is created. A complete
' archive holds volinfo.dbf plus database and document subfolders, and the same check is made in
' three places.
Imports System.IO
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports adodb
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Public Class frmPathAdv

    ''' <summary>
    ''' Browsing only fills tbPath; the TextChanged handler then rebuilds the tree and sets OK.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        FBD.Description = "Browse for Archive"
        If FBD.ShowDialog = DialogResult.OK Then tbPath.Text = FBD.SelectedPath
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Dim strPath As String
        strPath = tbPath.Text
        ' Appends a trailing backslash so names can be joined directly, e.g. C:\Arc becomes
        ' C:\Arc\ and the check looks for C:\Arc\volinfo.dbf.
        If strPath.Substring(strPath.Length - 1) <> "\" Then strPath = strPath & "\"
        ' Without the new-folder option, only a complete archive closes the dialog; otherwise the
        ' form stays open after the error message.
        If Not Me.FBD.ShowNewFolderButton Then
            If System.IO.Directory.Exists(strPath) AndAlso System.IO.File.Exists(strPath & "volinfo.dbf") AndAlso System.IO.Directory.Exists(strPath & "database") AndAlso System.IO.Directory.Exists(strPath & "document") Then
                DialogResult = Windows.Forms.DialogResult.OK
            Else
                MsgBox("Folder is empty or partially corrupted", MsgBoxStyle.Critical)
            End If
        Else
            If System.IO.Directory.Exists(strPath) Then
                DialogResult = Windows.Forms.DialogResult.OK
            Else
                ' In new-folder mode, a missing folder is created, along with any missing parent
                ' folders, before the dialog closes with OK.
                Dim dir As DirectoryInfo = System.IO.Directory.CreateDirectory(strPath)
                If dir Is Nothing Then
                    MsgBox("Folder " & strPath & " cannot be created", MsgBoxStyle.Critical)
                Else
                    DialogResult = Windows.Forms.DialogResult.OK
                End If
            End If
        End If
    End Sub


    Private Sub frmPathAdv_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub tbPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbPath.TextChanged
        ' The tree is rebuilt on every text change. A path that does not exist keeps OK disabled,
        ' except in new-folder mode, where OK creates it.
        Me.tvDir.Nodes.Clear()
        If Not System.IO.Directory.Exists(Me.tbPath.Text) Then
            Me.btnOK.Enabled = Me.FBD.ShowNewFolderButton AndAlso Me.tbPath.Text <> ""
            Exit Sub
        End If

        Dim n As TreeNode
        ' The root node carries no Tag, so selecting it leaves tbPath unchanged.
        n = Me.tvDir.Nodes.Add(Me.tbPath.Text)

        ' Walks the whole subtree on each text change.
        GetDirectorys(Me.tbPath.Text, n)
        Dim strPath As String = tbPath.Text
        If strPath.Substring(strPath.Length - 1) <> "\" Then strPath = strPath & "\"

        If System.IO.Directory.Exists(strPath) AndAlso System.IO.File.Exists(strPath & "volinfo.dbf") AndAlso System.IO.Directory.Exists(strPath & "database") AndAlso System.IO.Directory.Exists(strPath & "document") Then
            ' A complete archive enables OK in both modes; any other folder only in new-folder mode.
            Me.btnOK.Enabled = True
            'If it is already an archive, turn on the Archive icon of the first visible node
            n.ImageIndex = 1
        Else
            Me.btnOK.Enabled = Me.FBD.ShowNewFolderButton
            n.ImageIndex = 0
        End If

        n.Expand()
    End Sub
    ''' <summary>
    ''' Recursively adds one node per subfolder, storing its full path in Tag and giving archive
    ''' folders image 1. An error such as a denied folder is written to debug output and stops the
    ''' listing of that level only, while other levels keep their nodes.
    ''' </summary>
    Public Sub GetDirectorys(ByVal DirPath As String, ByVal Node As TreeNode)
        Try

            Dim Dir2 As DirectoryInfo
            Dim n As TreeNode
            For Each Dir2 In New DirectoryInfo(DirPath).GetDirectories
                n = Node.Nodes.Add(Dir2.Name)
                n.Tag = Dir2.FullName
                Dim strPath As String = Dir2.FullName
                If strPath.Substring(strPath.Length - 1) <> "\" Then strPath = strPath & "\"
                If System.IO.Directory.Exists(strPath) AndAlso System.IO.File.Exists(strPath & "volinfo.dbf") AndAlso System.IO.Directory.Exists(strPath & "database") AndAlso System.IO.Directory.Exists(strPath & "document") Then
                    'If it is an archive, turn on the Archive icon
                    n.ImageIndex = 1
                End If
                GetDirectorys(Dir2.FullName, n)
            Next
        Catch ex As Exception
            Debug.Write(ex.ToString)
        End Try
    End Sub

    Private Sub tvDir_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvDir.AfterSelect
        Dim folder As String = CType(Me.tvDir.SelectedNode.Tag, String)
        ' Setting the text fires tbPath_TextChanged, which clears the tree and rebuilds it rooted
        ' at the chosen folder.
        If Not folder Is Nothing Then tbPath.Text = folder
    End Sub
End Class
