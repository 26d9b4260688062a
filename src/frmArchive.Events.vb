' Manages the archive form and moves one triage document's rows between the live ctriage database
' and an archive folder. On load the form creates its registry subkey under the current user and
' restores the window position that closing saved there as "Left,Top". CopyCTriageDoc copies in
' either direction, calling CreateTable first so every target table file exists, and writes
' progress lines to a caller-supplied RichTextBox. DeleteTriage and DeleteSOFormDoc remove a
' document's rows matched by the DOC_ID and FLD_ID pair. The background worker BW fills the size
' column of the document list, while the list view and toolbar handlers manage sorting, selection
' and resetting.
Imports System.IO
Imports Microsoft.Win32

Partial Public Class frmArchive
    Inherits System.Windows.Forms.Form

#Region "Variable Declaration"

#End Region
#Region " Form & Control Events "
    Private Sub frmArchive_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Saves the position only when the Archive subkey exists, which frmArchive_Load ensures by
        ' creating it on every start.
        Dim Rkey As RegistryKey
        Dim value As String

        ' Opening registry
        Rkey = Registry.CurrentUser.OpenSubKey("Software\MiteRen\Archive", True)

        ' Setting location
        If Not Rkey Is Nothing Then
            ' Stored as "Left,Top", for example "120,85", which is the exact format
            ' frmArchive_Load splits on the comma.
            value = Me.Left & "," & Me.Top
            Rkey.SetValue("Location", value)
            Rkey.Close()
        End If

    End Sub


    Private Sub frmArchive_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim RKey, key As RegistryKey
        Dim value As String
        Dim values As String()

        ' Resets the counter that tFlashDir_Tick uses to stop the label flashing after four ticks.
        FlashCount = 0

        ' The starting state shows only Archive and Restore, the same as after Start Over.
        tbbL.Visible = False
        tbbA.Visible = False
        tbbLog.Visible = False
        tbbList.Visible = False
        SelAll.Visible = False
        tbbS1.Visible = False
        tbbArchive.Visible = True
        tbbRestore.Visible = True

        ' Open the "SOFTWARE" registry key. 
        RKey = Registry.CurrentUser.OpenSubKey("Software\MiteRen", True)

        ' Software\MiteRen must already exist under the current user. Only the Archive subkey
        ' is created here.
        key = RKey.OpenSubKey("Archive")

        ' Create Archive key if it does not exist
        If key Is Nothing Then
            RKey.CreateSubKey("Archive")
        End If

        RKey.Close()

        ' Reopened with write access, because the handle opened above was on the parent key and is
        ' already closed.
        RKey = Registry.CurrentUser.OpenSubKey("Software\MiteRen\Archive", True)

        If Not RKey Is Nothing Then
            ' Getting form location
            value = RKey.GetValue("Location", "")

            ' An empty value, as on the first run, keeps the designer position; otherwise "120,85"
            ' splits into "120" and "85", which are converted implicitly to Left and Top.
            If Not value = "" Then
                values = value.Split(",")

                Me.Left = values(0)
                Me.Top = values(1)
            End If

            RKey.Close()
        End If


        ' Switches off the framework check that would otherwise raise an exception when BW_DoWork
        ' updates TSPB and lvFldsDocs from the worker thread.
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False

    End Sub
#End Region
#Region "CopyTable"
    ''' <summary>
    ''' Returns True only when every table was created or already present and every copy step
    ''' finished; Action picks the direction, and any other value leaves both paths empty.
    ''' </summary>
    Private Function CopyCTriageDoc(ByVal Action As String, ByVal ArchivePath As String, ByVal FLD_ID As String, ByVal DOC_ID As String, ByRef Log As RichTextBox) As Boolean
        Dim PathFrom As String = ""
        Dim PathTo As String = ""
        Dim cmData As New ADODB.Command
        Dim Fld As ADODB.Field
        Dim rsData As ADODB.Recordset
        Dim rsData2 As ADODB.Recordset = Nothing
        Dim RecCount As Integer
        Dim DBTo As New ADODB.Connection
        Dim DBFrom As New ADODB.Connection
        Dim TableName As String
        Dim listOfFiles As New ArrayList
        Try
            If Action = "ARCHIVE" Then
                ' On archive, the target is a folder of free tables (SourceType=DBF) and the
                ' source is the ctriage.dbc database container; restore reverses the two.
                PathTo = ArchivePath & "database\ctriage\"
                PathFrom = DBPath & "ctriage\"
            End If
            If Action = "RESTORE" Then
                PathTo = DBPath & "ctriage\"
                PathFrom = ArchivePath & "database\ctriage\"
            End If

            ' This table list must match the one in DeleteTriage, or an archived document could
            ' leave rows behind in the live database.
            listOfFiles.Add("bldrpt")
            listOfFiles.Add("cthist")
            listOfFiles.Add("ctmeds")
            listOfFiles.Add("dactmi")
            listOfFiles.Add("dcpnyd")
            listOfFiles.Add("dhfail")
            listOfFiles.Add("dother")
            listOfFiles.Add("dsvary")
            listOfFiles.Add("dusang")
            listOfFiles.Add("dvalds")
            listOfFiles.Add("mtests")
            listOfFiles.Add("pcpque")
            listOfFiles.Add("trnupd")

            ' Create directory if it does not exists
            If Not Directory.Exists(PathTo) Then
                Directory.CreateDirectory(PathTo)
            End If

            ' Open database
            If btnOK.Tag = "ARCHIVE" Then
                DBTo.Open("Driver={Microsoft Visual FoxPro Driver};UID=;PWD=;SourceDB=" & PathTo & ";SourceType=DBF;Exclusive=No;BackgroundFetch=Yes;Collate=Machine;Null=No;Deleted=Yes;")
                DBFrom.Open("Driver={Microsoft Visual FoxPro Driver};UID=;PWD=;SourceDB=" & PathFrom & "ctriage.dbc;SourceType=DBC;Exclusive=No;BackgroundFetch=Yes;Collate=Machine;Null=No;Deleted=Yes;")
            End If
            If btnOK.Tag = "RESTORE" Then
                DBTo.Open("Driver={Microsoft Visual FoxPro Driver};UID=;PWD=;SourceDB=" & PathTo & "ctriage.dbc;SourceType=DBC;Exclusive=No;BackgroundFetch=Yes;Collate=Machine;Null=No;Deleted=Yes;")
                DBFrom.Open("Driver={Microsoft Visual FoxPro Driver};UID=;PWD=;SourceDB=" & PathFrom & ";SourceType=DBF;Exclusive=No;BackgroundFetch=Yes;Collate=Machine;Null=No;Deleted=Yes;")
            End If

            ' Create tables
            For Each TableName In listOfFiles
                ' Tables are created before any copying because the keyset recordset opened in
                ' the copy loop needs the target table to exist. Structure is read from DBFrom
                ' and the file is written under PathTo.
                If Not CreateTable(DBFrom, DBTo, PathTo, TableName) Then
                    DBTo.Close()
                    DBFrom.Close()
                    Return False
                End If
            Next

            ' Copy
            For Each TableName In listOfFiles
                RecCount = 0
                ' A new Command is built for each query so that the two positional parameters are
                ' never appended twice to the same object.
                cmData = Nothing
                cmData = New ADODB.Command
                cmData.ActiveConnection = DBTo
                ' The parameters bind in the order of the question marks, DOC_ID then FLD_ID, each
                ' as a 24-character fixed string.
                cmData.Parameters.Append(cmData.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, DOC_ID))
                cmData.Parameters.Append(cmData.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, FLD_ID))
                cmData.CommandText = "select * from " & TableName & " where DOC_ID=? and FLD_ID=?"
                rsData = cmData.Execute
                ' check if record already exists
                If rsData.EOF Then
                    rsData.Close()

                    cmData = Nothing
                    cmData = New ADODB.Command
                    cmData.ActiveConnection = DBFrom
                    cmData.Parameters.Append(cmData.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, DOC_ID))
                    cmData.Parameters.Append(cmData.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, FLD_ID))
                    cmData.CommandText = "select * from " & TableName & " where DOC_ID=? and FLD_ID=?"
                    rsData = cmData.Execute
                    If Not rsData.EOF Then
                        rsData2 = New ADODB.Recordset
                        ' A keyset cursor with optimistic locking opened on the full target table
                        ' allows the AddNew and Update calls below.
                        rsData2.Open(TableName, DBTo, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdTable)
                        RecCount = 0
                        While rsData.EOF = False
                            rsData2.AddNew()
                            For Each Fld In rsData.Fields
                                ' Fields are matched by name, which works because CreateTable
                                ' built the target structure from the source's own field list.
                                rsData2.Fields(Fld.Name).Value = Fld.Value
                            Next
                            rsData2.Update()
                            rsData.MoveNext()
                            RecCount += 1
                        End While
                        rsData2.Close()
                        rsData2 = Nothing
                    End If
                    rsData.Close()
                Else
                    rsData.Close()
                    Log.SelectionColor = Color.Blue
                    Log.AppendText(vbTab & TableName & ": Record already exist" & vbNewLine)
                    ' A table that already holds the record is skipped; the tables later in
                    ' the list are still checked and copied for this document.
                    Continue For
                End If
                Log.AppendText(vbTab & TableName & ": successfully copied" & RecCount & "Records" & vbNewLine)
            Next
            DBTo.Close()
            DBFrom.Close()
            Return True
        Catch ex As Exception
            ' Any exception, including one from a single table part-way through, ends the whole
            ' copy; rows already written to earlier tables stay in place.
            Log.SelectionColor = Color.Red
            Log.AppendText("Error:" & ex.ToString & vbNewLine)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True straight away when the .dbf already exists, without comparing its structure, so
    ''' an existing target table is reused as it stands.
    ''' </summary>
    Private Function CreateTable(ByVal DBfrom As ADODB.Connection, ByVal DBto As ADODB.Connection, ByVal Location As String, ByVal TableName As String) As Boolean
        Dim cmData As ADODB.Command
        Dim Fld As ADODB.Field
        Dim rsData As ADODB.Recordset

        Dim sDBF As String

        Try

            If File.Exists(Location & TableName & ".dbf") Then Return True

            cmData = New ADODB.Command
            sDBF = ""

            rsData = New ADODB.Recordset
            ' The source table is opened only to read its field list; no rows are read.
            rsData.Open(TableName, DBfrom, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdTable)


            For Each Fld In rsData.Fields


                ' Builds the column list: for fields ID and NAME it yields "(ID t1, NAME t2)",
                ' where each type text comes from GetFieldType.
                If sDBF <> "" Then
                    sDBF += ", "
                Else
                    sDBF += "("
                End If
                sDBF += Fld.Name & " " & GetFieldType(Fld)

            Next
            rsData.Close()
            sDBF += ")"
            ' The CREATE DBF statement writes a free table file at Location, and it runs on the
            ' target connection.
            cmData.CommandText = "CREATE DBF '" & Location & TableName & ".dbf' " & sDBF
            cmData.ActiveConnection = DBto
            cmData.Execute()

            Return True

        Catch ex As Exception
            ' Failures are not logged here; CopyCTriageDoc reacts to False by closing both
            ' connections and stopping.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Finds the form's data table through FORMDEF, then deletes the document's rows from it, and
    ''' returns False if the lookup or the delete fails.
    ''' </summary>
    Private Function DeleteSOFormDoc(ByVal DBFrom As ADODB.Connection, ByVal FLD_ID As String, ByVal DOC_ID As String, ByVal TemplateID As String, ByRef Log As RichTextBox) As Boolean
        Dim cmData As New ADODB.Command
        Dim rsData As ADODB.Recordset
        Dim TableName As String
        Try
            cmData.ActiveConnection = DBFrom
            cmData.Parameters.Append(cmData.CreateParameter("TEMPLATEID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 36, TemplateID))
            cmData.CommandText = "select * from FORMDEF where TEMPLATEID=?"
            rsData = cmData.Execute
            ' The name is read from the first matching FORMDEF row; if no row matches, reading at
            ' EOF raises an error and the Catch returns False.
            TableName = StrNull(rsData("TABLENAME").Value)

            ' Table names cannot be passed as parameters, so only plain identifiers are accepted
            If Not System.Text.RegularExpressions.Regex.IsMatch(TableName, "^[A-Za-z_][A-Za-z0-9_]*$") Then
                Return False
            End If

            cmData = Nothing 'avoid Parameter already exists error 
            cmData = New ADODB.Command
            cmData.ActiveConnection = DBFrom
            cmData.Parameters.Append(cmData.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, DOC_ID))
            cmData.Parameters.Append(cmData.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, FLD_ID))
            cmData.CommandText = "delete from " & TableName & " where DOC_ID=? and FLD_ID=?"
            rsData = cmData.Execute
            ' The success line is written whatever the number of rows deleted, including zero.
            Log.AppendText(vbTab & "SOForm: Successfully deleted" & vbNewLine)
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region
#Region "DELETE"
    ''' <summary>
    ''' Deletes the document's rows from each of the 13 live ctriage tables in list order; if one
    ''' delete throws, earlier tables stay deleted, later ones are untouched, and False is returned.
    ''' </summary>
    Public Function DeleteTriage(ByVal FLD_ID As String, ByVal DOC_ID As String, ByRef Log As RichTextBox) As Boolean
        Dim cmData As New ADODB.Command
        Dim DBtoDB As New ADODB.Connection
        Dim SourcePath As String
        Dim rsData As ADODB.Recordset
        Dim TableName As String
        Dim listOfFiles As New ArrayList

        Try
            SourcePath = DBPath & "ctriage\"

            listOfFiles.Add("bldrpt")
            listOfFiles.Add("cthist")
            listOfFiles.Add("ctmeds")
            listOfFiles.Add("dactmi")
            listOfFiles.Add("dcpnyd")
            listOfFiles.Add("dhfail")
            listOfFiles.Add("dother")
            listOfFiles.Add("dsvary")
            listOfFiles.Add("dusang")
            listOfFiles.Add("dvalds")
            listOfFiles.Add("mtests")
            listOfFiles.Add("pcpque")
            listOfFiles.Add("trnupd")
            DBtoDB.Open("Driver={Microsoft Visual FoxPro Driver};UID=;PWD=;SourceDB=" & SourcePath & "ctriage.dbc;SourceType=DBC;Exclusive=No;BackgroundFetch=Yes;Collate=Machine;Null=No;Deleted=Yes;")

            For Each TableName In listOfFiles
                cmData = Nothing 'avoid Parameter already exists error 
                cmData = New ADODB.Command
                cmData.ActiveConnection = DBtoDB
                cmData.Parameters.Append(cmData.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, DOC_ID))
                cmData.Parameters.Append(cmData.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, FLD_ID))
                cmData.CommandText = "delete from " & TableName & " where DOC_ID=? and FLD_ID=?"
                rsData = cmData.Execute
                ' Logged for every table, even where no row matched.
                Log.AppendText(vbTab & TableName & ": Successfully deleted Records" & vbNewLine)
            Next
            DBtoDB.Close()

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region
#Region " Column Sort "
    Private Sub lvFldsDocs_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvFldsDocs.ColumnClick


        Dim ch As ColumnHeader
        Dim SortValue As String
        ' With fewer than two items, sorting would change nothing, so the column state is left as
        ' it is.
        If lvFldsDocs.Items.Count < 2 Then
            Return
        End If
        ' Get column tag value
        SortValue = CStr(lvFldsDocs.Columns.Item(e.Column).Tag)

        ' Reset columns
        For Each ch In lvFldsDocs.Columns

            ch.ImageIndex = -1
            ch.Tag = ""
        Next

        ' Sort
        Select Case (SortValue)

            ' The Tag holds the direction for the next click: an empty Tag sorts ascending first,
            ' then clicks alternate, and clicking a different column restarts at ascending because
            ' the reset cleared its Tag.
            Case "Descending"

                lvFldsDocs.ListViewItemSorter = New ListViewItemComparer(e.Column, SortOrder.Descending)
                lvFldsDocs.Columns(e.Column).Tag = "Ascending"
                ' Descending shows image index 3 and ascending shows image index 4 on the column
                ' header.
                lvFldsDocs.Columns(e.Column).ImageIndex = 3

            Case "Ascending"

                lvFldsDocs.ListViewItemSorter = New ListViewItemComparer(e.Column, SortOrder.Ascending)
                lvFldsDocs.Columns(e.Column).Tag = "Descending"
                lvFldsDocs.Columns(e.Column).ImageIndex = 4

            Case Else

                lvFldsDocs.ListViewItemSorter = New ListViewItemComparer(e.Column, SortOrder.Ascending)
                lvFldsDocs.Columns(e.Column).Tag = "Descending"
                lvFldsDocs.Columns(e.Column).ImageIndex = 4

        End Select

    End Sub
#End Region
#Region " Select All "
    Private Sub lvFldsDocs_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvFldsDocs.KeyUp
        If e.Control AndAlso e.KeyCode = Keys.A Then
            Dim item As ListViewItem
            ' BeginUpdate and EndUpdate keep the list from redrawing after each single item is
            ' selected.
            lvFldsDocs.BeginUpdate()
            For Each item In lvFldsDocs.Items
                item.Selected = True
            Next
            lvFldsDocs.EndUpdate()
        End If
    End Sub
#End Region
#Region " Margin Event Functions "
#Region " Sanatization Information "
    ' holds original memoText and sanatized memoText and the name of the field the value was from.
    Public Class MemoFieldNameAndValue
        ''' <summary>
        ''' Name is the field, Value its text, and tName the table it came from; the parameterless
        ''' constructor leaves all three as Nothing.
        ''' </summary>
        Public Name As String
        Public Value As String
        Public tName As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal fieldName As String, ByVal fieldValue As String, ByVal tableName As String)
            Name = fieldName
            Value = fieldValue
            tName = tableName
        End Sub
    End Class

    ' Handles SANATIZE ALL FIELDS 
    Public Class sanatizationInfo
        Public Property originalValue As String
        Public Property sanatizedValue As String
    End Class
#End Region
#End Region
#Region " Form & Control Events "
    Private Sub lvFldsDocs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvFldsDocs.SelectedIndexChanged
        If lvFldsDocs.SelectedItems.Count > 0 Then

            'Make sure Treeview is synced with list
            If btnOK.Tag = "RESTORE" Then
                Dim Location As IDLocation
                Dim fnode As TreeNode

                ' In restore mode each item's Tag holds an IDLocation, and the last selected item
                ' decides which tree node is selected.
                Location = lvFldsDocs.SelectedItems(lvFldsDocs.SelectedItems.Count - 1).Tag
                fnode = tvVols.Nodes(Location.Location)
                tvVols.SelectedNode = fnode
            End If
            ' OK is usable only while at least one document is selected.
            btnOK.Enabled = True
        Else
            btnOK.Enabled = False
        End If
    End Sub

    Private Sub BW_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BW.DoWork

        ' Setting progress bar
        TSPB.Maximum = FldSizeArray.Count
        TSPB.Visible = True
        Dim idl As IDLocation
        Dim lvitem As ListViewItem
        Dim FldSize As Long
        Dim Count, Inc As Integer

        Count = 0
        Inc = 0

        ' Getting field Document Size
        For Each idl In FldSizeArray

            ' CanselSize is checked before each entry, so a cancel takes effect before the next
            ' size is computed.
            If CanselSize Then
                Exit For
            End If

            FldSize = DocumentsSize(idl.ID, idl.Location)
            lvitem = lvFldsDocs.Items.Item(idl.ID)
            ' Sizes are bytes shown as megabytes: 5,505,024 bytes gives 5.25 and shows "5.25MB",
            ' while 1,572,864 shows "1.5MB"; a size of zero leaves the column text unchanged.
            If FldSize > 0 Then
                lvitem.SubItems(5).Text = String.Format("{0:###0.0#}", FldSize / 1024 / 1024) & "MB"
            End If

            ' Setting progress bar
            Count = Count + 1
            TSPB.Value = Count
        Next

        ' The bar is reset and hidden whether the loop finished or was cancelled.
        TSPB.Value = 0
        TSPB.Visible = False
    End Sub

    Private Sub SB_PanelClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.StatusBarPanelClickEventArgs)

    End Sub

    Private Sub tFlashDir_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tFlashDir.Tick
        If lblDirections.Visible = False Then
            lblDirections.Visible = True
        Else
            lblDirections.Visible = False
        End If
        FlashCount = FlashCount + 1

        ' Four ticks make four toggles, so the label ends in the visibility it had when the timer
        ' started.
        If FlashCount = 4 Then
            tFlashDir.Enabled = False
            FlashCount = 0
        End If
    End Sub

    Private Sub frAdvFilter_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles frAdvFilter.Closed
        ' Setting the WithEvents field to Nothing also unhooks this form's handlers from the
        ' closed filter window.
        frAdvFilter = Nothing
    End Sub

    Private Sub btnStartOver_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartOver.Click
        tbMain.Height = 60
        lvFldsDocs.Items.Clear()
        tvVols.Nodes.Clear()
        btnOK.Visible = False

        ' Restores the same toolbar state that frmArchive_Load sets, so a new archive or restore
        ' starts from the initial choice.
        tbbL.Visible = False
        tbbA.Visible = False
        tbbLog.Visible = False
        tbbList.Visible = False
        SelAll.Visible = False
        tbbS1.Visible = False
        tbbArchive.Visible = True
        tbbRestore.Visible = True
        lblDirections.Text = "'Archive to volume' or 'Restore from volume'?"
        tbMain.Height = 60
    End Sub

#End Region
End Class

#Region " Sorting "
''' <summary>
''' Bundles an ADODB command with sort and selection strings so they can be passed around as one
''' object.
''' </summary>
Friend Class FilterOrder
    Public cmData As ADODB.Command
    Public SortBy As String
    Public SelectF As String

    Public Sub New(ByVal cm As ADODB.Command, ByVal Sort_By As String, ByVal Select_F As String)
        cmData = cm
        SortBy = Sort_By
        SelectF = Select_F
    End Sub
End Class
#End Region
