' Lets a user filter folder records from the main database into a list view, optionally measure
' each folder's documents in a background worker, and copy the selected folders with their
' documents into a new FoxPro DBF archive on disk. ShowFoldersList builds a parameterized WHERE
' clause and stores it with its ADO command in mvar_FOrder. The Fill methods read that shared
' state to populate lvFldsDocs. Archive creates a timestamped root directory and opens the archive
' connection through ArchivePathCreator, which copies table layouts with CreateTable. It then
' handles each selected row in turn: archive the folder, record it, copy its documents, and call
' DeleteFLD. The run stops at the first failed copy step.
Imports ADODB
Partial Public Class frmArchive
    Inherits System.Windows.Forms.Form

    '----------------------   Filter  -----------------------------------------------------
    Public Sub ShowFoldersList(ByVal Mode As Short)
        ' Parameters are appended in the same order that their "?" placeholders are added to
        ' DBWhere, because ADO binds positional parameters by order. Any new condition must add
        ' its text and its parameter together.
        Dim cmFolders As New ADODB.CommandClass
        Dim frFilter As frmFilter
        Dim DBQuery As String, DBOrder As String, DBWhere As String
        Dim litem, litemstat As ListItem


        DBWhere = ""
        DBQuery = ""
        DBOrder = ""

        ' Reset on every call, including Mode 1 and a cancelled dialog, so no earlier filter
        ' survives into the next fill.
        mvar_FOrder = Nothing

        Select Case Mode
            Case 0 'filter

                frFilter = New frmFilter()
                ' Any result other than OK disposes the dialog and leaves without touching the
                ' list.
                If frFilter.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then
                    frFilter.Dispose()
                    Exit Sub
                End If

                ' bFldSize later decides in FillFolders whether folders are queued for the size
                ' worker.
                bFldSize = frFilter.cbFldSize.Checked

                'Filter Visible level
                cmFolders.ActiveConnection = g_ManagerApplication.DB_Connection

                ' When the dialog's Active flag is True, none of the conditions below are added,
                ' so the query selects every folder.
                If frFilter.Active = False Then
                    litem = frFilter.cbSite.SelectedItem
                    ' An item with an empty Value stands for no site choice and adds no condition.
                    If Not litem Is Nothing AndAlso litem.Value <> "" Then
                        If DBWhere <> "" Then DBWhere = DBWhere & " and "
                        DBWhere = DBWhere & "Src_ste_id = ?"
                        cmFolders.Parameters.Append(cmFolders.CreateParameter("Src_ste_id", adVarChar, adParamInput, 8, litem.Value))
                    End If

                    ' The three radio buttons yield at most one Inactive condition: inactive binds
                    ' True, active binds False, and "all" adds nothing.
                    If frFilter.rbAllctive.Checked = False Then
                        If frFilter.rbInactive.Checked = True Then
                            'Only not active
                            If DBWhere <> "" Then DBWhere = DBWhere & " and "
                            DBWhere = DBWhere & "Inactive = ?"
                            cmFolders.Parameters.Append(cmFolders.CreateParameter("createdatea", adBoolean, adParamInput, 1, True))
                        End If
                        If frFilter.rbActive.Checked = True Then
                            'Only active
                            If DBWhere <> "" Then DBWhere = DBWhere & " and "
                            DBWhere = DBWhere & "Inactive = ?"
                            cmFolders.Parameters.Append(cmFolders.CreateParameter("createdatea", adBoolean, adParamInput, 1, False))
                        End If
                    End If

                    ' Text that IsDate rejects is skipped without a message, so an unreadable date
                    ' simply drops that bound from the query.
                    If frFilter.tbAfter.Text <> "" Then
                        If IsDate(frFilter.tbAfter.Text) = True Then
                            If DBWhere <> "" Then DBWhere = DBWhere & " and "
                            DBWhere = DBWhere & "createdate >= ?"
                            cmFolders.Parameters.Append(cmFolders.CreateParameter("createdatea", adDate, adParamInput, 8, CDate(frFilter.tbAfter.Text)))
                        End If
                    End If

                    If frFilter.tbBefore.Text <> "" Then
                        If IsDate(frFilter.tbBefore.Text) = True Then
                            If DBWhere <> "" Then DBWhere = DBWhere & " and "
                            DBWhere = DBWhere & "createdate <= ?"
                            cmFolders.Parameters.Append(cmFolders.CreateParameter("createdateB", adDate, adParamInput, 8, CDate(frFilter.tbBefore.Text)))
                        End If
                    End If

                    If frFilter.tbID.Text <> "" Then
                        If DBWhere <> "" Then DBWhere = DBWhere & " and "
                        DBWhere = DBWhere & "upper(Visible_id) like ?"
                        ' Both the column and the value are upper-cased, and the value is wrapped
                        ' in %, giving a case-insensitive substring match. For example, "ab" binds
                        ' "%AB%" and matches "xAbY".
                        cmFolders.Parameters.Append(cmFolders.CreateParameter("Visible_id", adVarChar, adParamInput, 15, "%" & frFilter.tbID.Text.ToUpper & "%"))
                    End If

                    If frFilter.tbName.Text <> "" Then
                        If DBWhere <> "" Then DBWhere = DBWhere & " and "
                        DBWhere = DBWhere & "upper(Descript) like ?"
                        cmFolders.Parameters.Append(cmFolders.CreateParameter("Descript", adVarChar, adParamInput, 60, "%" & frFilter.tbName.Text.ToUpper & "%"))
                    End If

                    litemstat = CType(frFilter.cbStatus.SelectedItem, ListItem)
                    If Not litemstat Is Nothing AndAlso litemstat.Value <> "" Then
                        If DBWhere <> "" Then DBWhere = DBWhere & " and "
                        DBWhere = DBWhere & "upper(Status) = ?"
                        ' Status is an exact, case-insensitive comparison, bound as a fixed-length
                        ' adChar of 25.
                        cmFolders.Parameters.Append(cmFolders.CreateParameter("Status", adChar, adParamInput, 25, UCase(litemstat.Value)))
                    End If
                End If
                ' The " where " prefix is added once at the end, because each condition above
                ' joins with " and " only when DBWhere is already non-empty. For example, site
                ' plus name gives " where Src_ste_id = ? and upper(Descript) like ?".
                If DBWhere <> "" Then DBWhere = " where " & DBWhere
                DBQuery = "select * from folder f " & DBWhere
                ' DBOrder stays empty on this path, so the stored query carries no ordering.
                mvar_FOrder = New FilterOrder(cmFolders, DBOrder, DBQuery)
                frFilter.Dispose()

                Try
                    ' Exceptions from FillFolders are swallowed here, though FillFolders also
                    ' catches its own errors and shows them in a message box.
                    FillFolders()
                    ' SelAll is enabled only after FillFolders returns.
                    SelAll.Enabled = True
                Catch ex As System.Exception
                End Try

            Case 1
                'Advanced Search
                If frAdvFilter Is Nothing Then
                    frAdvFilter = New SearchForm(Me)
                    AddHandler frAdvFilter.Result, AddressOf Me.SrchResult
                End If

                frAdvFilter.frOwner = Me
                frAdvFilter.Show()
        End Select

    End Sub

    ''' <summary>
    ''' Handler for the search form's Result event. It takes the size-check choice from the event
    ''' and refills the list from whatever mvar_FOrder holds at that moment.
    ''' </summary>
    Public Sub SrchResult(ByVal sender As System.Object, ByVal fldSize As Boolean)
        bFldSize = fldSize
        FillFolders()
    End Sub

    '--------------------------------------------------

    Public Sub FillArcFolders()
        ' Reads a query whose columns are FLD_DESC, FLD_ID, VOL_ID and FLD_VIS_ID, and tags each
        ' row with folder ID and volume ID. Status, user, date and size are filled with empty
        ' strings so every row keeps the same six-column layout.
        Dim cmData As ADODB.Command
        Dim rsData As ADODB.Recordset
        Dim litem As ListViewItem
        Try

            lvFldsDocs.Items.Clear()
            btnOK.Enabled = False
            lvFldsDocs.SmallImageList = ilTreeSmall

            ' Only the command is checked. mvar_FOrder itself must already be set, otherwise the
            ' access raises and the Catch shows the message.
            If Not mvar_FOrder.cmData Is Nothing Then
                cmData = mvar_FOrder.cmData

                ' CommandText is reset from SelectF on each fill, so the same stored parameters
                ' are reused with the same query.
                cmData.CommandText = mvar_FOrder.SelectF
                rsData = cmData.Execute
                ' BeginUpdate suppresses repainting while rows are added. The Finally guarantees
                ' EndUpdate even if a field read fails, otherwise the list would stay frozen.
                lvFldsDocs.BeginUpdate()
                Try
                    While Not rsData.EOF

                        'Desc
                        litem = lvFldsDocs.Items.Add(StrNull(rsData("FLD_DESC").Value))
                        litem.Tag = New IDLocation(StrNull(rsData("FLD_ID").Value), StrNull(rsData("VOL_ID").Value))
                        litem.ImageIndex = 0
                        'VisibleID
                        litem.SubItems.Add(StrNull(rsData("FLD_VIS_ID").Value))
                        'Status
                        litem.SubItems.Add("")
                        'Send User
                        litem.SubItems.Add("")
                        'Createdate
                        litem.SubItems.Add("")

                        litem.SubItems.Add("")

                        rsData.MoveNext()
                    End While
                Finally
                    lvFldsDocs.EndUpdate()
                End Try
                rsData.Close()
            End If
        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Same six-column layout as FillArcFolders, but uses the main table's column names and tags
    ''' every row with the VolID passed in rather than a per-row value.
    ''' </summary>
    Public Sub FillArcVolFolders(ByVal VolID As String)
        Dim cmData As ADODB.Command
        Dim rsData As ADODB.Recordset
        Dim litem As ListViewItem

        Try

            lvFldsDocs.Items.Clear()
            btnOK.Enabled = False
            lvFldsDocs.SmallImageList = ilTreeSmall

            If Not mvar_FOrder.cmData Is Nothing Then
                cmData = mvar_FOrder.cmData

                cmData.CommandText = mvar_FOrder.SelectF
                rsData = cmData.Execute

                lvFldsDocs.BeginUpdate()
                Try
                    While Not rsData.EOF

                        'Desc
                        litem = lvFldsDocs.Items.Add(StrNull(rsData("Descript").Value))
                        litem.Tag = New IDLocation(StrNull(rsData("Fld_id").Value), VolID)
                        litem.ImageIndex = 0
                        'VisibleID
                        litem.SubItems.Add(StrNull(rsData("Visible_id").Value))
                        'Status
                        litem.SubItems.Add(StrNull(rsData("Status").Value))
                        'Send User
                        litem.SubItems.Add(StrNull(rsData("Src_usr_nm").Value))
                        'Createdate
                        litem.SubItems.Add(StrNull(rsData("Createdate").Value))

                        litem.SubItems.Add("")

                        rsData.MoveNext()
                    End While
                Finally
                    lvFldsDocs.EndUpdate()
                End Try
                rsData.Close()
            End If
        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Refills the list from mvar_FOrder's query. When bFldSize is set, it queues each row's
    ''' IDLocation in FldSizeArray and starts BW only after the whole queue is built; the last
    ''' column starts empty.
    ''' </summary>
    Public Sub FillFolders()
        Dim cmData As ADODB.Command
        Dim rsData As ADODB.Recordset
        Dim litem As ListViewItem

        Try

            ' A size pass of an earlier list is stopped before the list and its queue are
            ' refilled; RunWorkerAsync below also needs the worker free. DoEvents keeps the UI
            ' and the worker's completion events running meanwhile.
            CanselSize = True
            While BW.IsBusy
                Application.DoEvents()
            End While
            CanselSize = False

            lvFldsDocs.Items.Clear()
            btnOK.Enabled = False
            lvFldsDocs.SmallImageList = ilTreeSmall

            If Not mvar_FOrder.cmData Is Nothing Then
                cmData = mvar_FOrder.cmData

                cmData.CommandText = mvar_FOrder.SelectF
                rsData = cmData.Execute
                ' Cleared here, after the wait above, so the new queue never mixes with entries
                ' from the previous list.
                FldSizeArray.Clear()
                While Not rsData.EOF

                    'Desc
                    litem = lvFldsDocs.Items.Add(StrNull(rsData("Fld_id").Value), StrNull(rsData("Descript").Value), "")
                    ' Unlike FillArcVolFolders, the location comes from each row's Location
                    ' column. Archive later passes it to ArchiveDOCS as the folder's subdirectory.
                    litem.Tag = New IDLocation(StrNull(rsData("Fld_id").Value), StrNull(rsData("Location").Value))
                    litem.ImageIndex = 0
                    'VisibleID
                    litem.SubItems.Add(StrNull(rsData("Visible_id").Value))
                    'Status
                    litem.SubItems.Add(StrNull(rsData("Status").Value))
                    'Send User
                    litem.SubItems.Add(StrNull(rsData("Src_usr_nm").Value))
                    'Createdate
                    litem.SubItems.Add(StrNull(rsData("Createdate").Value))

                    ' Every row gets the empty size column; only rows filled while bFldSize is
                    ' True are queued.
                    If bFldSize Then FldSizeArray.Add(litem.Tag)
                    litem.SubItems.Add("")

                    rsData.MoveNext()
                End While
                rsData.Close()
                ' RunWorkerAsync throws if BW is still busy, which the wait loop at the top rules
                ' out.
                If bFldSize Then
                    BW.RunWorkerAsync()
                End If
            End If

        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ' Returns total size of documents
    Public Function ShowDocuments(ByVal Fld_id As String, ByVal FNode As TreeNode, ByVal FldLocation As String) As Long
        ' Adds one child node per document of the folder to FNode, labelled "description ID#
        ' visible id" and tagged with DOC_ID. It also sums the byte lengths of those document
        ' files found on disk; missing files add nothing, and any exception returns -1 instead of
        ' a size.
        Dim cmData As New ADODB.CommandClass
        Dim rsData As ADODB.Recordset
        Dim strPath As String = DocPath & "icons\"
        Dim cnt As Long
        Dim im As Drawing.Image
        Dim nDoc As TreeNode
        Dim docFile As String
        Dim docInfo As IO.FileInfo

        Try
            cmData.ActiveConnection = g_ManagerApplication.DB_Connection

            ' The single placeholder is bound as adChar with length 24.
            cmData.Parameters.Append(cmData.CreateParameter("FLD_ID", adChar, adParamInput, 24, Fld_id))

            cmData.CommandText = "select * from XDOC where FLD_ID=?"
            rsData = cmData.Execute
            While Not rsData.EOF
                nDoc = FNode.Nodes.Add(StrNull(rsData("DESCRIPT").Value) & " ID# " & StrNull(rsData("VISIBLE_ID").Value))
                nDoc.Tag = rsData("DOC_ID").Value
                im = GetIcon(DocPath & "\" & FldLocation & "\" & StrNull(rsData("LOCATION").Value) & ".SOT", strPath, StrNull(rsData("DOCTYPE").Value))
                ' DocPath is concatenated directly with FldLocation, so DocPath must end with a
                ' separator. For example, DocPath "D:\Docs\", location "F1" and LOCATION "a.doc"
                ' give "D:\Docs\F1\a.doc".
                docFile = DocPath & FldLocation & "\" & StrNull(rsData("LOCATION").Value)
                If IO.File.Exists(docFile) = True Then
                    docInfo = New IO.FileInfo(docFile)
                    ' Lengths are summed in a Long, so totals above the Integer range do not
                    ' overflow.
                    cnt = cnt + docInfo.Length
                End If
                rsData.MoveNext()
            End While
            rsData.Close()
            Return cnt
        Catch ex As System.Exception
            ' -1 tells callers the walk failed; any nodes already added stay under FNode.
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Same size sum as ShowDocuments without touching a tree. It returns 0 for a folder with no
    ''' documents or no files on disk, and -1 on any exception, so callers must tell 0 apart from
    ''' -1.
    ''' </summary>
    Public Function DocumentsSize(ByVal Fld_id As String, ByVal FldLocation As String) As Long
        Dim cmData As New ADODB.CommandClass
        Dim rsData As ADODB.Recordset
        Dim cnt As Long = 0
        Dim docFile As String
        Dim docInfo As IO.FileInfo

        Try
            cmData.ActiveConnection = g_ManagerApplication.DB_Connection

            cmData.Parameters.Append(cmData.CreateParameter("FLD_ID", adChar, adParamInput, 24, Fld_id))

            cmData.CommandText = "select * from XDOC where FLD_ID=?"
            rsData = cmData.Execute
            While Not rsData.EOF
                docFile = DocPath & FldLocation & "\" & StrNull(rsData("LOCATION").Value)
                If IO.File.Exists(docFile) = True Then
                    docInfo = New IO.FileInfo(docFile)
                    cnt = cnt + docInfo.Length
                End If
                rsData.MoveNext()
            End While
            rsData.Close()

        Catch ex As System.Exception
            Return -1
        End Try
        Return cnt
    End Function

    '-------------------------------------  M A I N   -----------------------------------------------

    '*****************************************************************
    Private Function ArchivePathCreator(ByVal ArchiveInfo As ArchiveInfo) As ArchiveInfo

        ' The prefix is set on every call, overwriting whatever the caller put there.
        ArchiveInfo.ArchiveVolNamePrefix = "Disk"


        'Creating a folder on a disk
        If IO.Directory.Exists(ArchiveInfo.DBPath) = False Then IO.Directory.CreateDirectory(ArchiveInfo.DBPath)
        If IO.Directory.Exists(ArchiveInfo.DocPath) = False Then IO.Directory.CreateDirectory(ArchiveInfo.DocPath)



        ' Any connection left on the ArchiveInfo is closed and dropped before a fresh one is
        ' opened on DBPath, so only one archive connection is open per ArchiveInfo.
        If Not ArchiveInfo.cnArchive Is Nothing Then
            ArchiveInfo.cnArchive.Close()
            ArchiveInfo.cnArchive = Nothing
        End If


        ArchiveInfo.cnArchive = New ADODB.Connection
        ' With SourceType=DBF, the FoxPro ODBC driver treats SourceDB as a directory of free
        ' tables, and Deleted=Yes hides rows marked as deleted.
        ArchiveInfo.cnArchive.Open("Driver={Microsoft Visual FoxPro Driver};UID=;PWD=;SourceDB=" & ArchiveInfo.DBPath & ";SourceType=DBF;Exclusive=No;BackgroundFetch=Yes;Collate=Machine;Null=No;Deleted=Yes;")

        ' The four steps run in order and stop at the first failure by returning Nothing. The
        ' connection stays attached to ArchiveInfo so the caller can close it, as Archive does.
        If CreateTable(ArchiveInfo.cnArchive, ArchiveInfo.DBPath, "FOLDER") = False Then Return Nothing
        If CreateTable(ArchiveInfo.cnArchive, ArchiveInfo.DBPath, "XDOC") = False Then Return Nothing
        If CreateVolInfo(ArchiveInfo.cnArchive, ArchiveInfo.ArchFullPath) = False Then Return Nothing
        If CreateVolDat(ArchiveInfo.cnArchive, ArchiveInfo.ArchFullPath) = False Then Return Nothing

        Return ArchiveInfo
    End Function

    ''' <summary>
    ''' Runs one archive session: writes a header to an in-memory RTF log, creates a unique root
    ''' directory, prepares the archive database, then handles every selected row. It returns True
    ''' when the loop finishes; a folder whose DeleteFLD call returns False stays in the list
    ''' without stopping the run. Each failure branch and the normal end show the log, press
    ''' btnStartOver and close the archive connection.
    ''' </summary>
    Public Function Archive(ByVal Location As String, ByVal Desc As String, ByVal DestSize As Long) As Boolean
        Dim RTArcLog As RichTextBox = New RichTextBox()
        Dim frLog As frmLog = New frmLog
        Dim ArchiveInfo = New ArchiveInfo

        Try
            Dim datets As Date = Date.Now
            ' Each date part is appended as its plain number, with no padding or separators, to
            ' form the log file name kept in the Tag.
            RTArcLog.Tag = "ArcLog" & (datets.Year & datets.Month & datets.Day & datets.Hour & datets.Minute & datets.Second & datets.Millisecond & ".rtf")

            'Create LOG file
            RTArcLog.Clear()
            RTArcLog.SelectionFont = New System.Drawing.Font("Arial", 12, Drawing.FontStyle.Bold)
            RTArcLog.AppendText("Second Opinion Professional ARCHIVE Log" & vbCrLf)
            RTArcLog.AppendText("==========================" & vbCrLf)
            RTArcLog.AppendText(vbCrLf)
            RTArcLog.AppendText("Date: " & Date.Now & vbCrLf & vbCrLf)
            RTArcLog.AppendText(vbCrLf)
            RTArcLog.AppendText("============================================" & vbCrLf)
            RTArcLog.AppendText("Archive Name " & Desc & vbCrLf)
            RTArcLog.AppendText(vbCrLf)
            RTArcLog.AppendText("============================================" & vbCrLf)

            ArchiveInfo.ArchiveVolID = g_ManagerApplication.SystemUtility.GetGlobalID
            ' The set ID is the date plus the current hour and minute.
            ArchiveInfo.ArchiveVolSetID = Date.Now.ToString("yyyyMMdd-HHmm")

            ' The root is Location\Desc\ plus a timestamp down to ten-thousandths of a second,
            ' with a trailing backslash, so repeated runs with the same description land in
            ' separate directories. "hh" is the 12-hour clock, so the time part alone does not
            ' separate morning from evening.
            ArchiveInfo.ArchRootPath = IO.Path.Combine(Location, Desc) & "\" & Date.Now.ToString("MMddyyyy-hhmmssffff") & "\"

            If IO.Directory.Exists(ArchiveInfo.ArchRootPath) = False Then IO.Directory.CreateDirectory(ArchiveInfo.ArchRootPath)

            ArchiveInfo.Description = Desc

            RTArcLog.AppendText("============================================" & vbCrLf)
            RTArcLog.AppendText(vbCrLf)
            RTArcLog.AppendText("Session ID " & ArchiveInfo.ArchiveVolSetID & vbCrLf)
            RTArcLog.AppendText(vbCrLf)
            RTArcLog.AppendText("Saving files to " & ArchiveInfo.ArchFullPath & vbCrLf)

            'Create directory structure for saving
            If ArchivePathCreator(ArchiveInfo) Is Nothing Then
                ' The connection opened by ArchivePathCreator is still attached on this path and
                ' is closed here; the log is not shown.
                ArchiveInfo.cnArchive.Close()
                Return False
            End If
            ' ArcVolRecord receives the log file name held in the RichTextBox Tag.
            If ArcVolRecord(ArchiveInfo, ArchiveInfo.Description, RTArcLog.Tag) = False Then
                frLog.RT = RTArcLog
                frLog.ShowDialog()
                btnStartOver.PerformClick()
                ArchiveInfo.cnArchive.Close()
                ArchiveInfo.cnArchive = Nothing
                Return False
            End If

            'Progress window
            If frProgres Is Nothing Then
                ' The progress window is created once and kept in the form field. Every exit below
                ' closes it and sets it to Nothing, so the next run builds a new one.
                frProgres = New frmProgres()
                frProgres.Owner = Me
            End If

            frProgres.Show(Me)

            'Saving selected folders with their's documents
            Dim id As IDLocation
            For Each lvi As ListViewItem In lvFldsDocs.SelectedItems
                id = CType(lvi.Tag, IDLocation)
                ' For each folder the order is: copy the folder record, add its volume data entry,
                ' copy its documents within DestSize, then call DeleteFLD. Deletion runs only
                ' after all copies succeed, and the first failing copy step ends the whole run.
                If ArchiveFLD(ArchiveInfo.cnArchive, id.ID, RTArcLog) = True Then
                    If AddArcDat(ArchiveInfo, id.ID, "") = False Then
                        frProgres.Close()
                        frProgres = Nothing
                        frLog.RT = RTArcLog
                        frLog.ShowDialog()
                        btnStartOver.PerformClick()
                        ArchiveInfo.cnArchive.Close()
                        ArchiveInfo.cnArchive = Nothing
                        Return False
                    End If
                    If ArchiveDOCS(ArchiveInfo, id.ID, RTArcLog, id.Location, DestSize) = False Then
                        frProgres.Close()
                        frProgres = Nothing
                        frLog.RT = RTArcLog
                        frLog.ShowDialog()
                        btnStartOver.PerformClick()
                        ArchiveInfo.cnArchive.Close()
                        ArchiveInfo.cnArchive = Nothing
                        Return False
                    End If

                    ' When DeleteFLD returns False, the folder stays in the list and the loop
                    ' moves on.
                    If DeleteFLD(id.ID, RTArcLog) = True Then
                        lvFldsDocs.Items.Remove(lvi)
                    End If
                Else
                    frProgres.Close()
                    frProgres = Nothing
                    frLog.RT = RTArcLog
                    frLog.ShowDialog()
                    btnStartOver.PerformClick()
                    ArchiveInfo.cnArchive.Close()
                    ArchiveInfo.cnArchive = Nothing
                    Return False
                End If
            Next

            frProgres.Close()
            frProgres = Nothing
            frLog.RT = RTArcLog
            frLog.ShowDialog()
            btnStartOver.PerformClick()
            ArchiveInfo.cnArchive.Close()
            ArchiveInfo.cnArchive = Nothing
            Return True
        Catch ex As System.Exception
            ' Exceptions skip the log window and btnStartOver. Only the progress window and the
            ' connection are closed, and the error itself is not reported.
            If frProgres IsNot Nothing Then
                frProgres.Close()
                frProgres = Nothing
            End If

            If ArchiveInfo.cnArchive IsNot Nothing Then
                ArchiveInfo.cnArchive.Close()
                ArchiveInfo.cnArchive = Nothing
            End If

            Return False
        End Try
    End Function

    '-----------------------------------------------------------------------------------

    Private Function CreateTable(ByVal cnArchive As ADODB.Connection, ByVal Location As String, ByVal TableName As String) As Boolean
        ' Creates an empty DBF named after TableName in Location, with the same column names and
        ' types as the main database table of that name. An existing file is kept as it is, and
        ' its columns are not compared.
        Dim Field As ADODB.Field
        Dim cmCommand As ADODB.Command
        Dim rsTable As ADODB.Recordset
        Dim strFields As String

        Try
            ' Location must end with a separator because the file name is appended directly;
            ' ArchivePathCreator passes DBPath.
            If IO.File.Exists(Location & TableName & ".dbf") = True Then Return True

            cmCommand = New ADODB.Command()
            strFields = ""
            rsTable = New ADODB.Recordset

            ' The main table is opened only to read its Fields collection. GetFieldType turns each
            ' field into the type text used in the CREATE statement.
            rsTable.Open(TableName, g_ManagerApplication.DB_Connection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, CommandTypeEnum.adCmdTable)
            For Each Field In rsTable.Fields
                ' The first field opens the list with "(" and later ones are joined with ", ". For
                ' example, fields A and B give "(A t1, B t2)" once the closing parenthesis is
                ' added below; a table with no fields would give just ")".
                If strFields <> "" Then
                    strFields = strFields & ", "
                Else
                    strFields = "("
                End If
                strFields = strFields & Field.Name & " " & GetFieldType(Field)
            Next
            rsTable.Close()
            strFields = strFields & ")"

            cmCommand.CommandText = "CREATE DBF '" & Location & TableName & ".dbf' " & strFields

            ' The statement runs on the archive connection rather than the main one, so the new
            ' table is created in the archive directory.
            cmCommand.ActiveConnection = cnArchive
            cmCommand.Execute()

            Return True
        Catch ex As System.Exception
            ' The full exception text is shown, and False makes ArchivePathCreator return Nothing.
            MsgBox(ex.ToString)
            Return False
        End Try
    End Function

End Class
