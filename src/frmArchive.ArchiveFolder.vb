' Copies a folder and its documents from the manager's database connection into an archive
' connection, and writes progress and errors to a RichTextBox log. ArchiveFLD copies the FOLDER
' row through CopyFolder unless the archive already has it. ArchiveDOCS loads every XDOC row of
' the folder and, when a destination size limit is given, measures each document file. It copies
' each document the archive lacks through CopyDoc, AddArcDat and CopyDocData, and starts a new
' volume when the remaining documents no longer fit the size budget. GetFieldType turns an ADO
' field's type into a short code string, and GetDocSize reads a file's length.
Imports ADODB
Imports System.Reflection
Imports System.IO
Imports SONETManager

Partial Public Class frmArchive
    Inherits Form

    ''' <summary>
    ''' Maps an ADO field type to a code string, adding the size for fixed text and the precision
    ''' and scale for numerics. An adNumeric field of precision 10 and scale 2 gives "N(10, 2)", and
    ''' an adChar field of defined size 24 gives "C(24)". Any other type shows a message box and
    ''' returns an empty string, so callers get "" rather than an exception.
    ''' </summary>
    Private Function GetFieldType(ByVal Rec As Field) As String
        Dim sRet As String = ""
        Select Case Rec.Type
            Case ADODB.DataTypeEnum.adChar
                sRet = "C(" & Rec.DefinedSize & ")"
            Case ADODB.DataTypeEnum.adDBDate
                sRet = "D"
            Case ADODB.DataTypeEnum.adBoolean
                sRet = "L"
            Case ADODB.DataTypeEnum.adLongVarChar
                sRet = "M"
            Case ADODB.DataTypeEnum.adNumeric
                sRet = "N(" & Rec.Precision & ", " & Rec.NumericScale & ")"
            Case ADODB.DataTypeEnum.adDBTimeStamp
                sRet = "T"
            Case ADODB.DataTypeEnum.adInteger
                sRet = "I"
            Case Else
                MsgBox("Problem GetFieldType" & Rec.Type)
        End Select
        Return sRet
    End Function

#Region "Archive Folder"
    ''' <summary>
    ''' Makes sure the folder with this ID is in the archive. The lookup runs on the archive
    ''' connection with a 24-character fixed-width parameter, and the copy reads from the manager's
    ''' connection.
    ''' </summary>
    Private Function ArchiveFLD(ByVal cnArchive As ADODB.Connection, _
                            ByVal Fld_id As String, ByRef Log As RichTextBox) As Boolean
        Dim oComm As New ADODB.Command
        Dim rs As ADODB.Recordset
        Dim rsSource As New ADODB.Recordset
        Try
            oComm.ActiveConnection = cnArchive
            oComm.CommandText = "select FLD_ID,DESCRIPT,VISIBLE_ID from FOLDER where FLD_ID=?"
            oComm.Parameters.Append(oComm.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adChar, ParameterDirectionEnum.adParamInput, 24, Fld_id))
            rs = oComm.Execute
            ' Returns True when the folder was copied or is already in the archive. A failed
            ' copy (or a folder missing from the source) or an exception gives False.
            If rs.EOF Then
                ' Opening the whole FOLDER table with a keyset, optimistic-lock cursor gives
                ' CopyFolder an updatable recordset to append to. It is closed again before the
                ' copy result is checked.
                rsSource.Open("select * from FOLDER", cnArchive, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                Dim Copied As Boolean = CopyFolder(rsSource, g_ManagerApplication.DB_Connection, Fld_id, Log)
                rsSource.Close()
                If Not Copied Then Return False
            Else
                Log.SelectionColor = Color.Blue
                Log.AppendText("Folder: ID# (" & StrNull(rs.Fields("VISIBLE_ID").Value) & ") Exists, Skipped" & vbCrLf)
            End If
            Return True
        Catch ex As Exception
            Log.SelectionColor = Color.Red
            Log.AppendText("Error:" & ex.ToString & vbCrLf)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Copies the single source FOLDER row into a new row of RecordSetTo, matching columns by name,
    ''' so every source column must exist in the destination. It returns False without adding a row
    ''' when the source has no such folder. The query and Execute sit outside the Try, so their
    ''' errors reach the caller.
    ''' </summary>
    Private Function CopyFolder(ByVal RecordSetTo As Recordset, ByVal DBFrom As Connection, ByVal Fld_id As String, ByRef Log As RichTextBox) As Boolean
        Dim comFrom As New ADODB.Command
        comFrom.ActiveConnection = DBFrom
        comFrom.CommandText = "select * from FOLDER where FLD_ID=?"
        comFrom.Parameters.Append(comFrom.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adChar, ParameterDirectionEnum.adParamInput, 24, Fld_id))
        Dim rsFrom As Recordset = comFrom.Execute
        If Not rsFrom.EOF Then
            RecordSetTo.AddNew()
            For Each fld As ADODB.Field In rsFrom.Fields
                Try
                    ' The destination column's type, not the source's, picks the branch.
                    Select Case RecordSetTo.Fields(fld.Name).Type
                        Case ADODB.DataTypeEnum.adChar
                            ' Fixed-width text is cut to the destination column width; shorter text
                            ' and null go in as they are.
                            RecordSetTo.Fields(fld.Name).Value = If(IsDBNull(fld.Value), fld.Value, Strings.Left(CStr(fld.Value), RecordSetTo.Fields(fld.Name).DefinedSize))
                        Case Else
                            RecordSetTo.Fields(fld.Name).Value = fld.Value
                    End Select

                Catch ex As Exception
                    Debug.Write(fld.DefinedSize & "-" & RecordSetTo.Fields(fld.Name).DefinedSize)
                    Debug.Write(ex.ToString)
                    Log.AppendText(ex.ToString & vbCrLf)
                    ' The first failing field stops the copy and drops the unwritten new row.
                    RecordSetTo.CancelUpdate()
                    Return False
                End Try

            Next
            ' Update commits the new row only after every field has been assigned.
            RecordSetTo.Update()
            Log.AppendText("Folder:  ID# (" & StrNull(rsFrom.Fields("VISIBLE_ID").Value) & ") successfully copied" & vbCrLf)
            Return True
        Else
            Return False
        End If

    End Function
#End Region

    ''' <summary>
    ''' Returns the file length in bytes, or 0 when the file does not exist. An exception leaves the
    ''' function without a Return, so it also yields the Long default of 0.
    ''' </summary>
    Public Function GetDocSize(ByVal FName As String) As Long
        Try
            If File.Exists(FName) Then
                Dim fi As New FileInfo(FName)
                Return fi.Length
            Else
                Return 0
            End If
        Catch ex As Exception

        End Try
    End Function

#Region "Archive Docs"
    ''' <summary>
    ''' Copies the documents of one folder into the archive, treating DestSize as a per-volume byte
    ''' limit. DestSize 0 means no limit, because Budget then stays 0 and the fit test always
    ''' passes. Documents already in the archive are logged and counted but not copied. Returns True
    ''' once every document has been copied or skipped.
    ''' </summary>
    Private Function ArchiveDOCS(ByRef ArchiveInfo As ArchiveInfo, ByVal Fld_id As String, ByRef Log As RichTextBox, ByVal Fld_location As String, ByVal DestSize As Long) As Boolean
        Dim oComm As New ADODB.Command
        Dim oCommDOC As New ADODB.Command
        Dim rs, rsDOC, rsSource As ADODB.Recordset
        Dim arDocs As ArrayList
        Dim ArchDocs As Integer
        Try

            ' oCommDOC looks up a document in the archive. Its DOC_ID value starts as Missing and
            ' is filled in for each document just before the lookup.
            oCommDOC.ActiveConnection = ArchiveInfo.cnArchive
            oCommDOC.Parameters.Append(oComm.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ParameterDirectionEnum.adParamInput, 24, System.Reflection.Missing.Value))
            oCommDOC.Parameters.Append(oComm.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adChar, ParameterDirectionEnum.adParamInput, 24, Fld_id))
            oCommDOC.CommandText = "select DOC_ID,DESCRIPT,VISIBLE_ID from XDOC where DOC_ID=? and FLD_ID=?"

            oComm.ActiveConnection = g_ManagerApplication.DB_Connection
            ' A client-side cursor lets RecordCount report the real row count for the progress
            ' bar. The setting stays on the shared connection afterwards.
            oComm.ActiveConnection.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            oComm.CommandText = "select * from XDOC where FLD_ID=?"
            oComm.Parameters.Append(oComm.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adChar, ParameterDirectionEnum.adParamInput, 24, Fld_id))
            rs = oComm.Execute
            Dim Budget As Long
            Dim ArchiveDirSize As Long
            ' Budget is the space still free in the current volume: the limit minus what the
            ' archive directory already holds. With DestSize 1000 and 200 bytes already present,
            ' Budget starts at 800.
            Budget = DestSize
            If Budget > 0 Then
                ArchiveDirSize = GetDirectorySize(ArchiveInfo.ArchFullPath)
                Budget = Budget - ArchiveDirSize
            End If

            frProgres.pb.Maximum = rs.RecordCount
            ArchDocs = 0
            arDocs = New ArrayList
            While Not rs.EOF
                Dim ada As New aDocument(rs.Fields("DOC_ID").Value, rs.Fields("FLD_ID").Value, StrNull(rs.Fields("LOCATION").Value))
                ada.Descript = StrNull(rs.Fields("DESCRIPT").Value)
                ada.Location = StrNull(rs.Fields("LOCATION").Value)
                ' File sizes are read only when there is a limit; otherwise DocSize is not set
                ' here. A LOCATION that exists as given is used directly; otherwise it is treated
                ' as relative to DocPath plus the folder location.
                If Budget > 0 Then
                    If StrNull(rs.Fields("LOCATION").Value) <> "" Then
                        If File.Exists(StrNull(rs.Fields("LOCATION").Value)) Then
                            ada.DocSize = GetDocSize(StrNull(rs.Fields("LOCATION").Value))
                        Else
                            ada.DocSize = GetDocSize(DocPath & Fld_location & "\" & StrNull(rs.Fields("LOCATION").Value))
                        End If
                    End If
                End If
                arDocs.Add(ada)
                ' DoEvents keeps the form responsive while a large folder is read.
                Application.DoEvents()
                rs.MoveNext()
            End While

            Dim i As Integer
            ' Set once this method has started a volume of its own (see below).
            Dim NewVolume As Boolean = False
            i = 0
            ' Each pass looks at arDocs(i). A document that fits is handled and removed, and i
            ' goes back to 0, so the scan restarts from the first remaining document. A document
            ' that does not fit only advances i.
            While arDocs.Count > 0
                Dim aDoc As aDocument = arDocs.Item(i)

                ' A document fits when there is no limit, or when Budget minus its size stays
                ' above zero. With Budget 800, a 300-byte file fits and leaves 500; a 500-byte
                ' file would then leave 0, so it is passed over.
                If Not (Budget <> 0 AndAlso Budget - aDoc.DocSize <= 0) Then
                    oCommDOC.Parameters.Item("DOC_ID").Value = aDoc.Doc_id
                    rsDOC = oCommDOC.Execute

                    frProgres.lblMsg.Text = "Archiving Doc: " & aDoc.Descript

                    If rsDOC.EOF Then
                        rsSource = New Recordset
                        ' adCmdTable opens XDOC as a table so new rows can be appended.
                        rsSource.Open("XDOC", ArchiveInfo.cnArchive, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, CommandTypeEnum.adCmdTable)
                        If CopyDoc(rsSource, g_ManagerApplication.DB_Connection, aDoc.Doc_id, Log) Then
                            ' The archive record is added only when the XDOC row was actually
                            ' copied. A failure there, in the archive record, or in copying the
                            ' file data, stops the whole folder.
                            If Not AddArcDat(ArchiveInfo, Fld_id, aDoc.Doc_id) Then
                                rsSource.Close()
                                Return False
                            End If
                        Else
                            rsSource.Close()
                            Return False
                        End If
                        If Not CopyDocData(g_ManagerApplication.DB_Connection, ArchiveInfo.cnArchive, aDoc.Doc_id, _
                                   aDoc.Fld_id, DocPath, ArchiveInfo.DocPath, ArchiveInfo.DBPath, Log, "ARCHIVE", ArchiveInfo.ArchFullPath) Then
                            rsSource.Close()
                            Return False
                        End If
                        ' Only copied documents use up budget; documents skipped as already
                        ' archived do not.
                        Budget = Budget - aDoc.DocSize
                        rsSource.Close()
                        rsSource = Nothing
                    Else
                        Log.SelectionColor = Color.Blue
                        Log.AppendText(vbTab & "Document:" & StrNull(rsDOC.Fields("DESCRIPT").Value) & " ID# (" & StrNull(rsDOC.Fields("VISIBLE_ID").Value) & ") Exists, Skipped" & vbCrLf)
                    End If

                    ' Progress counts both copied and already archived documents, so it can reach
                    ' the RecordCount maximum.
                    ArchDocs = ArchDocs + 1
                    frProgres.pb.Value = ArchDocs
                    frProgres.Refresh()
                    arDocs.RemoveAt(i)
                    i = 0
                Else
                    i = i + 1
                    ' Nothing left fits, so a new volume is started and every remaining document
                    ' is retried against a fresh budget. When the volume started here last has
                    ' taken nothing of its budget yet, no fresh volume can hold what is left, and
                    ' the folder fails.
                    If i >= arDocs.Count Then
                        ' For example, with DestSize 1000 and an empty new directory, Budget stays
                        ' at 1000 - 0 = 1000 until a document is copied into it.
                        If NewVolume AndAlso Budget = DestSize - ArchiveDirSize Then
                            Log.SelectionColor = Color.Red
                            Log.AppendText("Error: Document " & aDoc.Descript & " does not fit an empty volume" & vbCrLf)
                            Return False
                        End If
                        NewVolume = True
                        ArchiveInfo.ArchiveVolNumber += 1
                        ArchiveInfo.ArchiveVolID = g_ManagerApplication.SystemUtility.GetGlobalID()
                        ' The set ID is the date, hour (0-23) and minute the volume starts.
                        ArchiveInfo.ArchiveVolSetID = DateTime.Now.ToString("yyyyMMdd-HHmm")
                        Log.AppendText("============================================" & vbCrLf)
                        Log.AppendText(vbCrLf)
                        Log.AppendText("Session ID " & ArchiveInfo.ArchiveVolSetID & vbCrLf)
                        Log.AppendText(vbCrLf)
                        Log.AppendText("Saving files to " & ArchiveInfo.ArchFullPath & vbCrLf)

                        ' If ArchivePathCreator returns Nothing or ArcVolRecord fails, the folder
                        ' stops before any document goes to the new volume.
                        If ArchivePathCreator(ArchiveInfo) Is Nothing Then
                            Return False
                        End If

                        If Not ArcVolRecord(ArchiveInfo, ArchiveInfo.Description, Log.Tag) Then
                            Return False
                        End If

                        ' The budget is recomputed the same way as at the start, measured against
                        ' the archive path as it stands after the volume change.
                        Budget = DestSize
                        If Budget > 0 Then
                            ArchiveDirSize = GetDirectorySize(ArchiveInfo.ArchFullPath)
                            Budget = Budget - ArchiveDirSize
                        End If
                        i = 0
                        ' The lookup command is rebuilt on ArchiveInfo.cnArchive as it stands now,
                        ' with the same two parameters and the same query.
                        oCommDOC = Nothing
                        oCommDOC = New ADODB.Command
                        oCommDOC.ActiveConnection = ArchiveInfo.cnArchive
                        oCommDOC.Parameters.Append(oComm.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ParameterDirectionEnum.adParamInput, 24, System.Reflection.Missing.Value))
                        oCommDOC.Parameters.Append(oComm.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adChar, ParameterDirectionEnum.adParamInput, 24, Fld_id))
                        oCommDOC.CommandText = "select DOC_ID,DESCRIPT,VISIBLE_ID from XDOC where DOC_ID=? and FLD_ID=?"
                    End If
                End If
            End While
            Return True
        Catch ex As Exception
            Log.SelectionColor = Color.Red
            Log.AppendText("Error:" & ex.ToString & vbCrLf)
            ' rsSource is set to Nothing after each copied document, so this closes only a
            ' recordset left open by the document being copied.
            If rsSource IsNot Nothing Then rsSource.Close()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Copies one XDOC row with name-matched columns and, unlike CopyFolder, does no width
    ''' trimming. When there is no source row it returns False before any row is added.
    ''' </summary>
    Private Function CopyDoc(ByVal RecordSetTo As Recordset, ByVal DBFrom As Connection, ByVal Doc_id As String, ByRef Log As RichTextBox) As Boolean
        Dim comFrom As New ADODB.Command
        Try
            comFrom.ActiveConnection = DBFrom
            comFrom.Parameters.Append(comFrom.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ParameterDirectionEnum.adParamInput, 24, Doc_id))
            comFrom.CommandText = "select * from XDOC where DOC_ID=?"

            Dim rsFrom As Recordset = comFrom.Execute
            If Not rsFrom.EOF Then

                RecordSetTo.AddNew()
                For Each fld As ADODB.Field In rsFrom.Fields
                    RecordSetTo.Fields(fld.Name).Value = fld.Value
                Next
                RecordSetTo.Update()
            Else
                Return False
            End If
            ' The log line reads DESCRIPT and VISIBLE_ID from the source row, so a failure there
            ' still goes to the Catch after the row has been saved.
            Log.AppendText(vbTab & "Document:" & StrNull(rsFrom.Fields("DESCRIPT").Value) & " ID# (" & StrNull(rsFrom.Fields("VISIBLE_ID").Value) & ") successfully copied" & vbCrLf)
            Return True
        Catch ex As Exception
            Log.SelectionColor = Color.Red
            Log.AppendText("Error:" & ex.ToString & vbCrLf)
            ' A row left half copied by AddNew is dropped, so the caller can close the recordset.
            RecordSetTo.CancelUpdate()
        End Try
        Return False
    End Function
#End Region

End Class
