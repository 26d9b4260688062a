' Records archive volumes and archived items in two stores: the central database reached through
' g_ManagerApplication.DB_Connection, and dBase tables in the volume folder ArchFullPath, opened
' through the Visual FoxPro ODBC driver. ArcVolRecord writes one volume row to ARCVOL and a
' matching row to VOLINFO. AddArcDat looks up a folder and a document and stores their details in
' ARCDAT and VOLDAT. DeleteDocs walks the XDOC rows of a folder and removes each row that
' DeleteDOC accepts. Each function returns True on success and False when it catches an exception.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports System.IO
Imports ADODB
Imports SONETManager
Imports Microsoft.Win32.Registry
Imports Microsoft.VisualBasic
Partial Public Class frmArchive
    Inherits System.Windows.Forms.Form
#Region "Accumulative Archive"

#Region "Archive Records"
    ''' <summary>
    ''' Adds one row to the central ARCVOL table and one to VOLINFO in the volume folder, both with
    ''' the same identifiers, user and timestamp; only ARCVOL also stores LOCATION and LOGPATH.
    ''' </summary>
    Public Function ArcVolRecord(ByVal ArchiveInfo As ArchiveInfo, ByVal Descript As String, ByVal LogName As String) As Boolean
        Dim cnVolume As ADODB.Connection = Nothing
        Try
            Dim Rs As Recordset
            Dim Arc_date As Date
            ' The time is read once, so DATE and TIME match in both tables even if the second
            ' write happens later.
            Arc_date = Date.Now
            ' open the archive volume information file
            Rs = New Recordset

            Rs.Open("ARCVOL", g_ManagerApplication.DB_Connection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, CommandTypeEnum.adCmdTable)
            Rs.AddNew()
            Rs.Fields("VOL_ID").Value = ArchiveInfo.ArchiveVolID
            Rs.Fields("DESCRIPT").Value = Descript
            Rs.Fields("VOL_NAME").Value = ArchiveInfo.ArchiveVolName
            Rs.Fields("VOL_SET").Value = ArchiveInfo.ArchiveVolSetID
            Rs.Fields("USR_NM").Value = g_ManagerApplication.SecurityManager.User.Usr_nm
            Rs.Fields("USR_ID").Value = g_ManagerApplication.SecurityManager.User.Usr_id
            Rs.Fields("DATE").Value = Arc_date
            ' TIME is kept as 24-hour text, so 2:05:09 PM is stored as 14:05:09.
            Rs.Fields("TIME").Value = Arc_date.ToString("HH:mm:ss")
            Rs.Fields("LOCATION").Value = ArchiveInfo.ArchFullPath
            Rs.Fields("LOGPATH").Value = LogName
            Rs.Update()
            Rs.Close()
            'open the dbf files of the volume and add the volume information

            cnVolume = New ADODB.Connection
            ' The volume folder is opened as a shared DBF source; Deleted=Yes hides rows marked
            ' deleted in those tables.
            cnVolume.Open("Driver={Microsoft Visual FoxPro Driver};UID=;PWD=;SourceDB=" & ArchiveInfo.ArchFullPath & ";SourceType=DBF;Exclusive=No;BackgroundFetch=Yes;Collate=Machine;Null=No;Deleted=Yes;", "", "", -1)
            Rs = Nothing
            Rs = New Recordset

            ' The ARCVOL row is already saved here, so an exception from now on leaves a central
            ' record with no VOLINFO row, and the result is False.
            Rs.Open("VOLINFO", cnVolume, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, CommandTypeEnum.adCmdTable)
            Rs.AddNew()
            Rs.Fields("VOL_ID").Value = ArchiveInfo.ArchiveVolID
            Rs.Fields("DESCRIPT").Value = Descript
            Rs.Fields("VOL_NAME").Value = ArchiveInfo.ArchiveVolName
            Rs.Fields("VOL_SET").Value = ArchiveInfo.ArchiveVolSetID
            Rs.Fields("USR_NM").Value = g_ManagerApplication.SecurityManager.User.Usr_nm
            Rs.Fields("USR_ID").Value = g_ManagerApplication.SecurityManager.User.Usr_id
            Rs.Fields("DATE").Value = Arc_date
            Rs.Fields("TIME").Value = Arc_date.ToString("HH:mm:ss")
            Rs.Update()
            Rs.Close()
            cnVolume.Close()
            cnVolume = Nothing
            Return True
        Catch ex As Exception
            ' Any failure, including one from the ARCVOL write, comes here and ends in a False
            ' result.
            If cnVolume IsNot Nothing Then cnVolume.Close()
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Builds one ARCDAT row from the FOLDER row for Fld_id and the XDOC row for Doc_id, then
    ''' copies the same values into a new VOLDAT row in the volume folder.
    ''' </summary>
    Public Function AddArcDat(ByVal ArchiveInfo As ArchiveInfo, ByVal Fld_id As String, ByVal Doc_id As String) As Boolean
        Dim cnVolume As ADODB.Connection = Nothing
        Dim rsVolDat As ADODB.Recordset 'Recordset for archive history information file
        Dim cmd As New ADODB.Command
        Dim Rs As New Recordset
        Try
            cnVolume = New ADODB.Connection
            cnVolume.Open("Driver={Microsoft Visual FoxPro Driver};UID=;PWD=;SourceDB=" & ArchiveInfo.ArchFullPath & ";SourceType=DBF;Exclusive=No;BackgroundFetch=Yes;Collate=Machine;Null=No;Deleted=Yes;", "", "", -1)
            rsVolDat = New Recordset
            rsVolDat.Open("VOLDAT", cnVolume, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, CommandTypeEnum.adCmdTable)
            rsVolDat.AddNew()
            'Record of the selected folder
            cmd.ActiveConnection = g_ManagerApplication.DB_Connection
            ' Both lookups send their key as a 24-character adChar parameter instead of putting it
            ' into the SQL text.
            cmd.Parameters.Append(cmd.CreateParameter("FLD_ID", DataTypeEnum.adChar, ParameterDirectionEnum.adParamInput, 24, Fld_id))
            cmd.CommandText = "select * from FOLDER where FLD_ID=?"
            Dim rsSource As ADODB.Recordset = cmd.Execute
            Rs.Open("ARCDAT", g_ManagerApplication.DB_Connection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, CommandTypeEnum.adCmdTable)
            Rs.AddNew()
            ' When no folder matches Fld_id, vol_id and all folder fields stay unset on the new
            ' ARCDAT row.
            If Not rsSource.EOF Then
                Rs.Fields("vol_id").Value = ArchiveInfo.ArchiveVolID
                Rs.Fields("fld_id").Value = rsSource.Fields("FLD_ID").Value
                Rs.Fields("fld_desc").Value = rsSource.Fields("descript").Value
                ' visible_id is cut to the width of fld_vis_id; with a 30-character value and a
                ' 20-character column, the first 20 characters are kept.
                Rs.Fields("fld_vis_id").Value = Strings.Left(CStr(rsSource.Fields("visible_id").Value), Rs.Fields("fld_vis_id").DefinedSize)
            End If
            'Record of the selected document
            cmd = Nothing
            cmd = New ADODB.Command
            cmd.ActiveConnection = g_ManagerApplication.DB_Connection
            cmd.Parameters.Append(cmd.CreateParameter("DOC_ID", DataTypeEnum.adChar, ParameterDirectionEnum.adParamInput, 24, Doc_id))
            cmd.CommandText = "select * from XDOC where DOC_ID=?"
            rsSource = cmd.Execute
            If Not rsSource.EOF Then
                Rs.Fields("doc_id").Value = rsSource.Fields("DOC_ID").Value
                Rs.Fields("doc_desc").Value = rsSource.Fields("descript").Value
            Else
                Rs.Fields("doc_id").Value = ""
                Rs.Fields("doc_desc").Value = ""
            End If

            If Not rsVolDat.EOF Then
                ' VOLDAT copies from the pending ARCDAT row, so it gets the same cut and defaulted
                ' values.
                rsVolDat.Fields("vol_id").Value = Rs.Fields("vol_id").Value
                rsVolDat.Fields("fld_id").Value = Rs.Fields("fld_id").Value
                rsVolDat.Fields("fld_desc").Value = Rs.Fields("fld_desc").Value
                rsVolDat.Fields("fld_vis_id").Value = Rs.Fields("fld_vis_id").Value
                rsVolDat.Fields("doc_id").Value = Rs.Fields("doc_id").Value
                rsVolDat.Fields("doc_desc").Value = Rs.Fields("doc_desc").Value
            End If
            ' VOLDAT is saved before ARCDAT, so a failure on the ARCDAT update leaves a VOLDAT row
            ' behind and returns False.
            rsVolDat.Update()
            rsVolDat.Close()
            Rs.Update()
            Rs.Close()
            cnVolume.Close()
            Return True

        Catch ex As Exception
            If cnVolume IsNot Nothing Then cnVolume.Close()
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Lists every XDOC row whose FLD_ID equals Fld_id and lets DeleteDOC decide, row by row,
    ''' whether that row is removed.
    ''' </summary>
    Public Function DeleteDocs(ByVal Fld_id As String, ByVal location As String, ByRef Log As System.Windows.Forms.RichTextBox) As Boolean
        Dim Rs As New ADODB.Recordset
        Try
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = g_ManagerApplication.DB_Connection
            ' A Nothing folder id is sent as an empty string.
            cmd.Parameters.Append(cmd.CreateParameter("FLD_ID", DataTypeEnum.adChar, ParameterDirectionEnum.adParamInput, 24, If(Fld_id, "")))
            cmd.CommandText = "select * from XDOC where FLD_ID=?"
            Rs.Open(cmd, , CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            While Not Rs.EOF
                ' DeleteDOC gets the open recordset, the target location and the row's LOCATION
                ' value passed through StrNull; the XDOC row is deleted only when it returns True.
                If DeleteDOC(Rs, location, StrNull(Rs.Fields("LOCATION").Value), Log) Then Rs.Delete()
                Rs.MoveNext()
            End While
            Rs.Close()
            ' The result is True even when DeleteDOC refused some rows; it is False only after an
            ' exception.
            Return True
        Catch ex As Exception
            ' The colour is set before the text is appended, so the error message appears in red
            ' in the log box.
            Log.SelectionColor = System.Drawing.Color.Red
            Log.AppendText("Error:" & ex.ToString & vbNewLine)
        End Try
        Return False
    End Function
#End Region

#End Region
End Class
