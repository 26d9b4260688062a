' Restores folders and their documents from an archive volume on disk back into the main database,
' and fills the form's lists and tree from archive or main tables. Each volume folder holds FoxPro
' tables, read through ADO with the Visual FoxPro ODBC driver: volinfo.dbf and voldat.dbf at its
' root, plus database and document subfolders. btnOK_Click chooses archive or restore from
' btnOK.Tag. A restore checks the volume, then runs RestoreFLD and RestoreDOCS for each selected
' folder, in that order. Both write to one shared RichTextBox log, which is shown when the run
' ends, whether it succeeds or fails.
Imports ADODB
Imports IniFile
Imports System.IO
Imports Microsoft.Win32
Partial Public Class frmArchive
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Path must end with a backslash, because subfolder and table names are appended to it
    ''' directly. The built command and its open connection are passed to FilterOrder, and
    ''' FillArcVolFolders then fills the list for the volume.
    ''' </summary>
    Private Sub ShowFldList(ByVal Path As String, ByVal Vol_id As String)
        Dim cmd As New Command
        Dim cn As Connection
        Dim FldsFilter As String
        Try
            lvFldsDocs.Items.Clear()
            btnOK.Enabled = False
            lvFldsDocs.SmallImageList = Me.ilTreeSmall
            ' A volume without a database subfolder cannot be opened by the driver, so the method
            ' stops here and leaves the list empty.
            If Not Directory.Exists(Path & "database") Then
                MsgBox("Corrapted folder")
                Exit Sub
            End If

            cn = New Connection
            cn.Open("Driver={Microsoft Visual FoxPro Driver};UID=;PWD=;SourceDB=" & Path & "database" & ";SourceType=DBF;Exclusive=No;BackgroundFetch=Yes;Collate=Machine;Null=No;Deleted=Yes;")

            cmd.ActiveConnection = cn
            ' Without voldat.dbf there is no volume-to-folder map, so every folder in the archive
            ' is listed.
            If File.Exists(Path & "voldat.dbf") Then
                FldsFilter = GetVolFolders(Path, Vol_id)
                ' GetVolFolders returns "ALL" unchanged, an empty string when it finds no rows or
                ' fails, or a quoted list of IDs.
                Select Case FldsFilter
                    Case "ALL"
                        cmd.CommandText = "select * from folder"
                    Case ""
                        ' An empty filter still builds an IN clause. It asks only for an empty ID
                        ' instead of falling back to all folders.
                        cmd.CommandText = "select * from folder where fld_id in ('')"
                    Case Else
                        ' Only the volume's folders, each ID of the list bound to its own ? marker.
                        Dim Ids As String() = FldsFilter.Replace("'", "").Split(","c)
                        For Each Id As String In Ids
                            cmd.Parameters.Append(cmd.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, Id.Trim))
                        Next
                        cmd.CommandText = "select * from folder where fld_id in (" & String.Join(", ", Enumerable.Repeat("?", Ids.Length)) & ")"
                End Select
            Else
                cmd.CommandText = "select * from folder"
            End If

            mvar_FOrder = New FilterOrder(cmd, "", cmd.CommandText)
            FillArcVolFolders(Vol_id)

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Adds one child node under FNode for each ARCDAT row of this folder and volume in the main
    ''' database. Rows with an empty description are skipped. Each node's Tag holds the DOC_ID and
    ''' it uses image 2.
    ''' </summary>
    Private Sub ShowVolDocList(ByVal Vol_id As String, ByVal Fld As IDLocation, ByVal FNode As TreeNode)
        Dim cmd As New Command
        Dim DocPathIcon As String = DocPath & "\icons\"
        Dim r As Recordset
        Try
            cmd.ActiveConnection = g_ManagerApplication.DB_Connection
            cmd.Parameters.Append(cmd.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 24, Fld.ID))
            cmd.Parameters.Append(cmd.CreateParameter("VOL_ID", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 24, Vol_id))
            cmd.CommandText = "select * from ARCDAT where FLD_ID=? and VOL_ID=?"
            r = cmd.Execute
            Dim tmpNode As TreeNode
            Do While Not r.EOF
                If Not StrNull(r.Fields("DOC_DESC").Value) = "" Then
                    tmpNode = FNode.Nodes.Add(StrNull(r.Fields("DOC_DESC").Value))
                    tmpNode.Tag = r.Fields("DOC_ID").Value
                    tmpNode.ImageIndex = 2
                    tmpNode.SelectedImageIndex = 2
                End If
                r.MoveNext()
            Loop

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Adds a node under FNode for each main-database XDOC row of the folder, with text such as
    ''' "Invoice ID# 17" and the DOC_ID in its Tag. Any exception ends the loop silently and keeps
    ''' the nodes already added.
    ''' </summary>
    Private Sub ShowDocList(ByVal Fld As IDLocation, ByVal FNode As TreeNode)
        Dim cmd As New Command
        Dim DocPathIcon As String = DocPath & "\icons\"
        Dim r As Recordset
        Dim tmpNode As TreeNode
        Dim iconImage As Image
        Try
            cmd.ActiveConnection = g_ManagerApplication.DB_Connection
            cmd.Parameters.Append(cmd.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 24, Fld.ID))
            cmd.CommandText = "select * from XDOC where FLD_ID=?"
            r = cmd.Execute
            Do While Not r.EOF
                tmpNode = FNode.Nodes.Add(StrNull(r.Fields("DESCRIPT").Value) & " ID# " & StrNull(r.Fields("VISIBLE_ID").Value))
                tmpNode.Tag = r.Fields("DOC_ID").Value
                iconImage = Nothing
                If Not iconImage Is Nothing Then
                End If
                r.MoveNext()
            Loop

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Tries the document file itself as a bitmap first, then a file named after Type in the icons
    ''' folder. If neither exists, or either load throws, it returns image 2 of ilTreeSmall.
    ''' </summary>
    Public Function GetIcon(ByVal DocLocation As String, ByVal IconsLocation As String, ByVal Type As String) As Image
        Try
            If File.Exists(DocLocation) Then
                Return New Bitmap(DocLocation)
            Else
                If Type = "IMAGE" Then

                End If
                If File.Exists(IconsLocation & Type) Then
                    Return New Bitmap(IconsLocation & Type)
                Else
                    Return ilTreeSmall.Images(2)
                End If
            End If

        Catch ex As Exception
            Return ilTreeSmall.Images(2)
        End Try

    End Function

    Private Sub tvVols_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvVols.AfterSelect
        Dim tmpFLD As IDLocation
        ' Node Tags hold IDLocation values. A node without one clears the list and shows nothing.
        tmpFLD = e.Node.Tag
        lvFldsDocs.Items.Clear()
        If tmpFLD Is Nothing Then
            Exit Sub
        Else
            ' The tree's own Tag is passed along as the second argument for the selected node.
            ShowVolFldList(tmpFLD, tvVols.Tag)
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Works on the selected list items, whose texts are collected for the confirmation dialog.
    ''' btnOK.Tag decides whether this is an archive run or a restore run.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim FldArr As New ArrayList
        Dim itm As ListViewItem
        If lvFldsDocs.SelectedItems.Count = 0 Then
            MsgBox("You did not select any Folders", MsgBoxStyle.Exclamation)
            Exit Sub
        Else
            For Each itm In lvFldsDocs.SelectedItems
                FldArr.Add(itm.Text)
            Next
            Select Case CStr(btnOK.Tag)
                Case "ARCHIVE"
                    Dim ArchiveLocation As String
                    Dim ArchiveID As String
                    Dim ArchiveSize As Long
                    Dim frWarning As frmWarning
                    frWarning = New frmWarning
                    ' Location, size and name all come from the warning dialog. The list is
                    ' cleared and OK hidden only when Archive reports success.
                    If frWarning.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        ArchiveLocation = frWarning.fLocation
                        ArchiveSize = frWarning.cbArchiveSize.SelectedValue
                        ArchiveID = frWarning.tbName.Text

                        If Archive(ArchiveLocation, ArchiveID, ArchiveSize) Then
                            lvFldsDocs.Items.Clear()
                            btnOK.Visible = False
                        End If
                    End If
                    ' The dialog is disposed on both OK and cancel, after its values have been
                    ' read.
                    frWarning.Dispose()
                Case "RESTORE"
                    Dim frFldList As New frmFldList(FldArr)
                    If frFldList.ShowDialog = Windows.Forms.DialogResult.OK Then
                        Dim RestoreLocation As String
                        ' If nothing is selected, the first root volume is used. Restore later
                        ' reads tvVols.SelectedNode.Tag, so a node must be selected before calling
                        ' it.
                        If tvVols.SelectedNode Is Nothing Then tvVols.SelectedNode = tvVols.Nodes(0)
                        Dim tmpID As IDLocation = tvVols.SelectedNode.Tag
                        RestoreLocation = tmpID.Location
                        ' When the volume's stored location is gone, the user is asked where the
                        ' volume now is. The prompt is seeded with the last location saved in the
                        ' current user's registry key, or "c:\" if the key has no value.
                        If Not Directory.Exists(RestoreLocation) Then
                            Dim LastArchivePath As String = ""
                            Dim tryPath As frmPathAdv
                            Dim RK As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Second Opinion\Archive")
                            If Not RK Is Nothing Then
                                LastArchivePath = RK.GetValue("LastArchiveLocation", "c:\")
                                RK.Close()
                            End If
                            tryPath = New frmPathAdv

                            tryPath.FBD.RootFolder = Environment.SpecialFolder.MyComputer
                            tryPath.FBD.ShowNewFolderButton = False
                            tryPath.FBD.SelectedPath = LastArchivePath
                            tryPath.lblMsg.Text = "Insert the volume ID# " & tmpID.ID & " into:"
                            tryPath.tbPath.Text = LastArchivePath

                            If tryPath.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                                RestoreLocation = tryPath.tbPath.Text
                                tryPath.Dispose()
                                ' Restore appends "database\" and other names directly to the
                                ' path, so a trailing backslash is added. For example, "D:\Vol1"
                                ' becomes "D:\Vol1\".
                                If Not RestoreLocation.Substring(RestoreLocation.Length - 1) = "\" Then RestoreLocation = RestoreLocation & "\"

                                ' The key is reopened writable. If it does not exist, OpenSubKey
                                ' returns Nothing and the path is not saved.
                                RK = Registry.CurrentUser.OpenSubKey("Software\Second Opinion\Archive", True)
                                If Not RK Is Nothing Then
                                    RK.SetValue("LastArchiveLocation", RestoreLocation)
                                    RK.Close()
                                End If
                            Else
                                tryPath.Dispose()
                                Exit Sub
                            End If
                        End If
                        ' On success the list and the volume tree are both cleared, because the
                        ' restored items are now in the main database.
                        If Restore(RestoreLocation) Then
                            lvFldsDocs.Items.Clear()
                            tvVols.Nodes.Clear()
                            btnOK.Visible = False
                        End If
                    End If
            End Select
            GC.Collect()
        End If
    End Sub

    ''' <summary>
    ''' Location is the volume root with a trailing backslash. The volume must contain volinfo.dbf
    ''' and the database and document subfolders before anything is touched.
    ''' </summary>
    Public Function Restore(ByVal Location As String) As Boolean
        Dim Log As New RichTextBox
        Dim cn As Connection
        Dim DBLocation As String
        Dim frLog As frmLog
        frLog = New frmLog
        Dim ID As IDLocation
        DBLocation = Location & "database\"
        If Not Directory.Exists(Location) OrElse Not File.Exists(Location & "volinfo.dbf") OrElse Not Directory.Exists(Location & "database") OrElse Not Directory.Exists(Location & "document") Then
            MsgBox("Folder is empty or partially corrupted", MsgBoxStyle.Critical)
            Return False
        Else

            ID = tvVols.SelectedNode.Tag
            ' Checks that the volume table at Location really holds the ID of the selected tree
            ' node. This keeps a different volume at the same path from being restored under the
            ' wrong ID.
            If GetVolID(Location, ID.ID) Then
                With DateTime.Now
                    ' The log's file name is kept in Tag and built from unpadded date parts. For
                    ' example, 9:05:07.042 on 3 Jan 2024 gives "2024139574" plus "2.rtf" at the
                    ' end.
                    Log.Tag = "ResoreLog" & .Year & .Month & .Day & .Hour & .Minute & .Second & .Millisecond & ".rtf"
                End With
                Log.Clear()
                Log.SelectionFont = New Font("Arial", 12, FontStyle.Bold)
                Log.AppendText("Second Opinion Professional RESTORE LOG" & vbNewLine)
                Log.AppendText("==========================" & vbNewLine)
                Log.AppendText(vbNewLine)
                Log.AppendText("Date: " & Date.Now & vbNewLine & vbNewLine)
                Log.AppendText(vbNewLine)
                Log.AppendText("============================================" & vbNewLine)
                Log.AppendText(vbNewLine)
                Log.AppendText("Restore from volume " & tvVols.SelectedNode.Text & vbNewLine)
                Log.AppendText(vbNewLine)
                Log.AppendText("============================================" & vbNewLine)
                ' The progress form is reused if it already exists. RestoreDOCS reads its bar and
                ' label, so it must be shown before the loop starts.
                If frProgres Is Nothing Then
                    frProgres = New frmProgres
                    frProgres.Owner = Me
                End If
                frProgres.Show(Me)
                cn = New Connection
                ' One connection to the volume's database folder serves every folder and document
                ' copied in this run.
                cn.Open("Driver={Microsoft Visual FoxPro Driver};UID=;PWD=;SourceDB=" & DBLocation & ";SourceType=DBF;Exclusive=No;BackgroundFetch=Yes;Collate=Machine;Null=No;Deleted=Yes;")
                ' Each selected item's Tag holds the folder's IDLocation. The folder row is
                ' restored before its documents, and the first failure in either step ends the
                ' whole run.
                For Each itm As ListViewItem In lvFldsDocs.SelectedItems
                    ID = itm.Tag
                    If RestoreFLD(cn, ID.ID, Log) Then
                        If Not RestoreDOCS(cn, ID.ID, Log, Location) Then
                            ' On failure the connection and progress form are released and the log
                            ' is shown. btnStartOver then resets the form before returning False.
                            cn.Close()
                            frProgres.Close()
                            frProgres = Nothing

                            frLog.RT = Log
                            frLog.ShowDialog()
                            btnStartOver.PerformClick()
                            Return False
                        End If
                    Else
                        cn.Close()
                        frProgres.Close()
                        frProgres = Nothing
                        frLog.RT = Log
                        frLog.ShowDialog()
                        btnStartOver.PerformClick()
                        Return False
                    End If
                Next
                ' The success path does the same cleanup and reset, then returns True.
                cn.Close()
                frProgres.Close()
                frProgres = Nothing

                frLog.RT = Log
                frLog.ShowDialog()

                btnStartOver.PerformClick()
                Return True
            Else
                MsgBox("Archive ID# " & ID.ID & " was not found in Location " & Location, MsgBoxStyle.Exclamation)
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Opens Path as a FoxPro source and returns True if VOLINFO has any row with this volume ID.
    ''' Any exception, such as a missing table, also returns False, which reads the same as "not
    ''' found".
    ''' </summary>
    Public Function GetVolID(ByVal Path As String, ByVal ID As String) As Boolean
        Dim cmd As New Command
        Dim cn As Connection
        Try
            cn = New Connection
            cn.Open("Driver={Microsoft Visual FoxPro Driver};UID=;PWD=;SourceDB=" & Path & ";SourceType=DBF;Exclusive=No;BackgroundFetch=Yes;Collate=Machine;Null=No;Deleted=Yes;")
            cmd.ActiveConnection = cn
            cmd.CommandText = "select * from VOLINFO where VOL_ID=?"
            cmd.Parameters.Append(cmd.CreateParameter("VOL_ID", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 32, ID))
            Dim rs As Recordset
            rs = cmd.Execute
            Dim Found As Boolean = Not rs.EOF
            rs.Close()
            cn.Close()
            Return Found


        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' "ALL" is passed back without touching the database. Otherwise the result is a
    ''' comma-separated quoted list of the volume's distinct folder IDs, such as "'A1', 'B2'". No
    ''' rows or any error gives "".
    ''' </summary>
    Public Function GetVolFolders(ByVal Path As String, ByVal ID As String) As String
        Dim cmd As New Command
        Dim cn As Connection
        Dim FldsList As String = ""
        Dim rs As Recordset
        Try
            If ID = "ALL" Then
                Return ID
            End If

            cn = New Connection
            cn.Open("Driver={Microsoft Visual FoxPro Driver};UID=;PWD=;SourceDB=" & Path & ";SourceType=DBF;Exclusive=No;BackgroundFetch=Yes;Collate=Machine;Null=No;Deleted=Yes;")
            cmd.ActiveConnection = cn
            cmd.Parameters.Append(cmd.CreateParameter("VOL_ID", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 24, ID))
            ' Grouping by FLD_ID gives one row per folder, even when VOLDAT holds several rows for
            ' the same folder.
            cmd.CommandText = "select * from VOLDAT where VOL_ID=? group by FLD_ID"
            rs = cmd.Execute
            If Not rs.EOF Then
                Do While Not rs.EOF
                    If Not FldsList = "" Then FldsList = FldsList & ", "
                    FldsList = FldsList & "'" & StrNull(rs.Fields("FLD_ID").Value) & "'"
                    rs.MoveNext()
                Loop
                cn.Close()
                Return FldsList
            Else
                cn.Close()
                Return ""
            End If


        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Adds the folder row from the archive to the main database only if no folder with that ID
    ''' exists there yet. An existing folder is logged in blue as skipped and still counts as
    ''' success.
    ''' </summary>
    Private Function RestoreFLD(ByVal cnArchive As Connection, ByVal Fld_id As String, ByRef Log As RichTextBox) As Boolean
        Dim cmd As New Command
        Dim rsMain As Recordset
        Dim rsArchive As New Recordset
        Try
            cmd.ActiveConnection = g_ManagerApplication.DB_Connection
            cmd.Parameters.Append(cmd.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 24, Fld_id))
            cmd.CommandText = "select FLD_ID,DESCRIPT,VISIBLE_ID from FOLDER where FLD_ID=?"
            rsMain = cmd.Execute
            If rsMain.EOF Then
                ' CopyFolder needs an updatable keyset recordset on the main FOLDER table to add
                ' the archived row to. The recordset is closed before the result is checked.
                rsArchive.Open("select * from FOLDER", g_ManagerApplication.DB_Connection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                Dim Copied As Boolean = CopyFolder(rsArchive, cnArchive, Fld_id, Log)
                rsArchive.Close()
                If Not Copied Then Return False
            Else
                Log.SelectionColor = Color.Blue
                Log.AppendText("Folder: ID# (" & StrNull(rsMain.Fields("VISIBLE_ID").Value) & ") Exists, Skipped" & vbNewLine)
            End If
            Return True
        Catch ex As Exception
            ' Errors are written to the shared log in red, and False makes Restore stop the run.
            Log.SelectionColor = Color.Red
            Log.AppendText("Error:" & ex.ToString & vbNewLine)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Copies every archived document of the folder into the main XDOC table when its DOC_ID is
    ''' missing there. It then calls CopyDocData for every document, including skipped ones, passing
    ''' the volume's document folder, DocPath and DBPath in RESTORE mode.
    ''' </summary>
    Private Function RestoreDOCS(ByVal cnArchive As Connection, ByVal Fld_id As String, ByRef Log As RichTextBox, ByVal ArchivePath As String) As Boolean
        Dim cmd As New Command
        Dim rsMain As Recordset
        Dim rsDest As Recordset
        Dim rsDest2 As Recordset
        Dim cmdDest As New Command
        Try
            cmdDest.ActiveConnection = g_ManagerApplication.DB_Connection

            ' The main-database lookup command is prepared once. Its DOC_ID value is filled in for
            ' each archived row inside the loop.
            cmdDest.Parameters.Append(cmd.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 24))
            cmdDest.Parameters.Append(cmd.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 24, Fld_id))
            cmdDest.CommandText = "select DOC_ID,DESCRIPT,VISIBLE_ID from XDOC where DOC_ID=? and FLD_ID=?"

            ' Get all docs from archive
            cmd.ActiveConnection = cnArchive
            ' A client-side cursor makes RecordCount return the real count, which sets the
            ' progress bar maximum. This setting stays on the shared archive connection for later
            ' calls.
            cmd.ActiveConnection.CursorLocation = CursorLocationEnum.adUseClient
            cmd.Parameters.Append(cmd.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 24, Fld_id))
            cmd.CommandText = "select * from XDOC where FLD_ID=?"
            rsMain = cmd.Execute
            frProgres.pb.Maximum = rsMain.RecordCount
            Dim CurCount As Integer = 0

            Do While Not rsMain.EOF
                ' The lookup matches on both DOC_ID and this folder's ID. A document with the same
                ' ID in another folder is therefore treated as missing here.
                cmdDest.Parameters("DOC_ID").Value = rsMain.Fields("DOC_ID").Value
                rsDest = cmdDest.Execute
                frProgres.lblMsg.Text = "Restoring Doc:" & StrNull(rsMain.Fields("DESCRIPT").Value)
                If rsDest.EOF Then
                    rsDest2 = New Recordset
                    rsDest2.Open("select * from XDOC", g_ManagerApplication.DB_Connection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                    ' If one CopyDoc or CopyDocData call fails, the whole folder returns False,
                    ' and Restore stops all remaining folders.
                    If Not CopyDoc(rsDest2, cnArchive, rsMain.Fields("DOC_ID").Value, Log) Then
                        rsDest2.Close()
                        Return False
                    End If
                    rsDest2.Close()
                    rsDest2 = Nothing
                Else
                    Log.SelectionColor = Color.Blue
                    Log.AppendText(vbTab & "Document:" & StrNull(rsDest.Fields("DESCRIPT").Value) & " ID# (" & StrNull(rsDest.Fields("VISIBLE_ID").Value) & ") Exists, Skipped" & vbNewLine)
                End If

                If Not CopyDocData(cnArchive, g_ManagerApplication.DB_Connection, rsMain.Fields("DOC_ID").Value, rsMain.Fields("FLD_ID").Value, ArchivePath & "document\", DocPath, DBPath, Log, "RESTORE", ArchivePath) Then
                    Return False
                End If

                CurCount = CurCount + 1
                frProgres.pb.Value = CurCount
                frProgres.Refresh()
                ' DoEvents lets the progress form repaint during the long loop, which runs on the
                ' UI thread.
                System.Windows.Forms.Application.DoEvents()
                rsMain.MoveNext()
            Loop
            Return True
        Catch ex As Exception
            Log.SelectionColor = Color.Red
            Log.AppendText("Error:" & ex.ToString & vbNewLine)
            Return False
        End Try

    End Function

End Class
