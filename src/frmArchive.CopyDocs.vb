Imports System.Text.RegularExpressions

Partial Public Class frmArchive
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies the FORMDEF row whose TEMPLATEID matches into RecordSetTo, which the caller must
    ''' already have open and updatable. Returns True whether or not a row was found. A query error
    ''' is not caught here, so it reaches the caller.
    ''' </summary>
    Private Function CopyForm(ByVal RecordSetTo As ADODB.Recordset, ByVal DBFrom As ADODB.Connection, ByVal template_id As String, ByRef Log As RichTextBox) As Boolean
        Dim cmdTemp As New ADODB.Command
        Dim fld As ADODB.Field
        Dim rcFrom As ADODB.Recordset

        cmdTemp.ActiveConnection = DBFrom
        ' TEMPLATEID is bound as a 36-character fixed-length value, the same width DeleteSOFormDoc
        ' uses.
        cmdTemp.Parameters.Append(cmdTemp.CreateParameter("TEMPLATEID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 36, template_id))
        cmdTemp.CommandText = "select * from FORMDEF where TEMPLATEID=?"
        rcFrom = cmdTemp.Execute()

        If Not rcFrom.EOF Then
            'table existed in Source
            RecordSetTo.AddNew()
            ' Only the first matching source row is copied. Columns are matched by name, so
            ' RecordSetTo must have every source column or the assignment throws.
            For Each fld In rcFrom.Fields
                RecordSetTo.Fields(fld.Name).Value = fld.Value
            Next
            RecordSetTo.Update()
            Log.AppendText("FORM:" & StrNull(rcFrom.Fields("DESCRIPT").Value) & " successfully copied" & vbCrLf)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Copies a document file and its companion .SOT and .SOA files from Source to Target, and
    ''' never replaces a file already at the target. A missing main document is logged in red but
    ''' still returns True. Only an exception returns False.
    ''' </summary>
    Public Function CopyImgDoc(ByVal Source As String, ByVal Target As String, ByRef Log As RichTextBox) As Boolean
        Dim thumbSource As String
        Dim thumbTarget As String
        Try
            'copy doc file
            If Not IO.File.Exists(Target) Then
                If IO.File.Exists(Source) Then
                    ' The overwrite flag only matters if the target appears between the existence
                    ' check and the copy.
                    IO.File.Copy(Source, Target, True)
                    Log.SelectionColor = Color.Green
                    Log.AppendText(vbTab & vbTab & "Document " & Source & " copied" & vbCrLf)
                Else
                    Log.SelectionColor = Color.Red
                    Log.AppendText(vbTab & vbTab & "Document " & Source & " Missing" & vbCrLf)
                End If
            Else
                Log.SelectionColor = Color.Blue
                Log.AppendText(vbTab & vbTab & "Document " & Target & " Already exist" & vbCrLf)
            End If
            ' Companions are looked for under two names: the full name plus the suffix, checked
            ' here, and the name with its last four characters replaced, checked below. A missing
            ' companion is skipped without a log line.
            If Not IO.File.Exists(Target & ".SOT") Then
                If IO.File.Exists(Source & ".SOT") Then
                    IO.File.Copy(Source & ".SOT", Target & ".SOT", True)
                    Log.SelectionColor = Color.Green
                    Log.AppendText(vbTab & vbTab & "Document thumbnail copied" & vbCrLf)
                End If
            End If

            ' Drops the last four characters, which assumes a three-letter extension with its dot.
            ' For example, "D:\vol\123.tif" gives "D:\vol\123", so the next check looks for
            ' "D:\vol\123.SOT". A path shorter than four characters makes Substring throw, and the
            ' catch turns that into a logged error and False.
            thumbTarget = Target.Substring(0, Target.Length - 4)
            thumbSource = Source.Substring(0, Source.Length - 4)
            If Not IO.File.Exists(thumbTarget & ".SOT") Then
                If IO.File.Exists(thumbSource & ".SOT") Then
                    IO.File.Copy(thumbSource & ".SOT", thumbTarget & ".SOT", True)
                    Log.SelectionColor = Color.Green
                    Log.AppendText(vbTab & vbTab & "Document thumbnail copied" & vbCrLf)
                End If
            End If
            If Not IO.File.Exists(Target & ".SOA") Then
                If IO.File.Exists(Source & ".SOA") Then
                    IO.File.Copy(Source & ".SOA", Target & ".SOA", True)
                    Log.SelectionColor = Color.Green
                    Log.AppendText(vbTab & vbTab & "Document annotation copied" & vbCrLf)
                End If
            End If
            If Not IO.File.Exists(thumbTarget & ".SOA") Then
                If IO.File.Exists(thumbSource & ".SOA") Then
                    IO.File.Copy(thumbSource & ".SOA", thumbTarget & ".SOA", True)
                    Log.SelectionColor = Color.Green
                    Log.AppendText(vbTab & vbTab & "Document annotation copied" & vbCrLf)
                End If
            End If
            Return True
        Catch ex As Exception
            Log.SelectionColor = Color.Red
            Log.AppendText("Error:" & ex.ToString & vbCrLf)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Copies the MED01 row keyed by FLD_ID from DBFrom to DBTo unless DBTo already has one. An
    ''' existing target row ends the method with True and a blue log line. Any ADO error is logged
    ''' in red and returns False.
    ''' </summary>
    Private Function CopyMed01Doc(ByVal DBFrom As ADODB.Connection, ByVal DBTo As ADODB.Connection, ByVal FLD_ID As String, ByVal DOC_ID As String, ByRef Log As RichTextBox) As Boolean
        Dim cmdTemp As New ADODB.Command
        Dim fld As ADODB.Field
        Dim rcTo As ADODB.Recordset
        Dim rcFrom As ADODB.Recordset
        Dim rcTemp As ADODB.Recordset = Nothing

        Try
            'new table to add
            cmdTemp.ActiveConnection = DBTo
            cmdTemp.Parameters.Append(cmdTemp.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, FLD_ID))
            cmdTemp.CommandText = "select * from MED01 where FLD_ID=?"
            rcTo = cmdTemp.Execute()
            If rcTo.EOF Then
                'table does not exist in TO
                'check if table to copy exists
                cmdTemp = Nothing
                ' The first Command already holds a FLD_ID parameter and is bound to DBTo, so a
                ' fresh one is made for the DBFrom query.
                cmdTemp = New ADODB.Command
                cmdTemp.ActiveConnection = DBFrom
                cmdTemp.Parameters.Append(cmdTemp.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, FLD_ID))
                cmdTemp.CommandText = "select * from MED01 where FLD_ID=?"
                rcFrom = cmdTemp.Execute()

                rcTemp = New ADODB.Recordset
                ' The whole target table is opened with a keyset cursor and optimistic locking so
                ' a row can be added. It is opened before the source check, which is why both
                ' branches close it.
                rcTemp.Open("MED01", DBTo, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdTable)

                If Not rcFrom.EOF Then
                    'table existed in Source
                    rcTemp.AddNew()
                    ' Only the first source row is copied, with columns matched by name, so MED01
                    ' in DBTo needs every source column.
                    For Each fld In rcFrom.Fields
                        rcTemp.Fields(fld.Name).Value = fld.Value
                    Next
                    rcTemp.Update()
                    rcTemp.Close()
                    rcTemp = Nothing
                Else
                    Log.AppendText(vbTab & vbTab & "Document Med01 is Missing" & vbCrLf)
                    'not exist, so skip
                    rcTemp.Close()
                End If
            Else
                Log.SelectionColor = Color.Blue
                Log.AppendText(vbTab & "Med01: Already exist" & vbCrLf)
                Return True
            End If
            Log.SelectionColor = Color.Green
            Log.AppendText(vbTab & "Med01: successfully copied" & vbCrLf)
            Return True
        Catch ex As Exception
            Log.SelectionColor = Color.Red
            Log.AppendText("Error:" & ex.ToString & vbCrLf)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Copies the row with the given DOC_ID from TableName in DBFrom to DBTo, unless DBTo already
    ''' has one. TableName is placed into the SQL text as given, so it must name the same table in
    ''' both databases.
    ''' </summary>
    Private Function CopyGenXDoc(ByVal TableName As String, ByVal DBFrom As ADODB.Connection, ByVal DBTo As ADODB.Connection, ByVal FLD_ID As String, ByVal DOC_ID As String, ByRef Log As RichTextBox) As Boolean
        Dim cmdTemp As New ADODB.Command
        Dim fld As ADODB.Field
        Dim rcTo As ADODB.Recordset
        Dim rcFrom As ADODB.Recordset
        Dim rcTemp As ADODB.Recordset = Nothing
        Dim memoList As List(Of MemoFieldNameAndValue)
        Dim memoFNAV As MemoFieldNameAndValue

        Try
            'new table to add
            cmdTemp.ActiveConnection = DBTo
            cmdTemp.Parameters.Append(cmdTemp.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, DOC_ID))
            ' Unlike MED01, these tables are matched on DOC_ID alone. The 24-character width
            ' matches the other ID parameters.
            cmdTemp.CommandText = "select * from " & TableName & " where DOC_ID=?"
            rcTo = cmdTemp.Execute()
            If rcTo.EOF Then
                'table does not exist in TO
                'check if table to copy exists
                cmdTemp = Nothing
                cmdTemp = New ADODB.Command
                cmdTemp.ActiveConnection = DBFrom
                cmdTemp.Parameters.Append(cmdTemp.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, DOC_ID))
                cmdTemp.CommandText = "select * from " & TableName & " where DOC_ID=?"
                rcFrom = cmdTemp.Execute()

                rcTemp = New ADODB.Recordset
                rcTemp.Open(TableName, DBTo, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdTable)
                ' Memo values collected here are written only after the new row has been saved.
                memoList = New List(Of MemoFieldNameAndValue)

                If Not rcFrom.EOF Then
                    'table existed in Source
                    rcTemp.AddNew()
                    For Each fld In rcFrom.Fields
                        ' A memo column gets an empty string in the new row, and its text is
                        ' written afterwards by DoSafeUpdate. That method appends the text in
                        ' short literal chunks and finds the row by doc_id, so Update must run
                        ' first. A null memo is kept as an empty string.
                        If fld.Type = ADODB.DataTypeEnum.adLongVarChar Then
                            memoList.Add(New MemoFieldNameAndValue(fld.Name, If(IsDBNull(fld.Value), "", CStr(fld.Value)), TableName))
                            rcTemp.Fields(fld.Name).Value = ""
                        Else
                            rcTemp.Fields(fld.Name).Value = fld.Value
                        End If
                    Next
                    rcTemp.Update()

                    For Each memoFNAV In memoList
                        DoSafeUpdate(memoFNAV, DBTo, DOC_ID)
                    Next

                    rcTemp.Close()
                    rcTemp = Nothing
                Else
                    Log.AppendText(vbTab & vbTab & "Document " & TableName & " is Missing" & vbCrLf)
                    'not exist, so skip
                    rcTemp.Close()
                End If
            Else
                Log.SelectionColor = Color.Blue
                Log.AppendText(vbTab & TableName & ": Already exist" & vbCrLf)
                Return True
            End If
            Log.AppendText(vbTab & TableName & ": successfully copied" & vbCrLf)
            Return True
        Catch ex As Exception
            Log.SelectionColor = Color.Red
            Log.AppendText("Error:" & ex.ToString & vbCrLf)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Writes a memo value into the rows with doc_id equal to DOC_ID. It first clears the field,
    ''' then appends the text in chunks of at most 100 characters, each passed through sanitize and
    ''' wrapped in a bracket-delimited literal. For a 250-character value it runs four statements:
    ''' the clear, then appends of 100, 100 and 50 characters. An empty value only clears the field.
    ''' </summary>
    Public Sub DoSafeUpdate(ByVal mFieldNameAndValue As MemoFieldNameAndValue, ByRef DBTo As ADODB.Connection, ByVal DOC_ID As String)
        Dim str As String
        Dim msg As String = mFieldNameAndValue.Value
        Dim msgLength As Integer = msg.Length
        Dim amount As Integer
        ' Table and field names go into the SQL text unchanged. Only DOC_ID and the memo text pass
        ' through sanitize.
        str = "UPDATE " & mFieldNameAndValue.tName & " SET " & mFieldNameAndValue.Name & " = '' WHERE doc_id=[" & sanitize(DOC_ID) & "]"
        DBTo.Execute(str)
        Dim t As Integer = 0
        While t < msgLength
            amount = determineIncrementAmount(t, msgLength)
            ' For example, with field NOTES and chunk "a]b", this builds
            ' "NOTES=NOTES+[a]+CHR(93)+[b]", which appends the three characters a, ] and b.
            str = "UPDATE " & mFieldNameAndValue.tName & " SET " & mFieldNameAndValue.Name & "=" & mFieldNameAndValue.Name & "+[" & sanitize(msg.Substring(t, amount)) & "] WHERE doc_id=[" & sanitize(DOC_ID) & "]"
            DBTo.Execute(str)
            t += amount
        End While
    End Sub
    ''' <summary>
    ''' Returns the size of the next chunk: 100 while more than 100 characters remain, and otherwise
    ''' the rest. For a length of 250, i=0 gives 100, i=100 gives 100 and i=200 gives 50, so the
    ''' loop ends at exactly 250.
    ''' </summary>
    Private Function determineIncrementAmount(ByVal i As Integer, ByVal stringLength As Integer)
        If stringLength - i > 100 Then
            Return 100
        Else
            Return stringLength - i
        End If
    End Function
    ''' <summary>
    ''' Prepares text to sit inside a [ ] string literal in the FoxPro SQL that DoSafeUpdate builds.
    ''' Each "[", "]", "?" and ";" is replaced by closing the literal, adding CHR of that character,
    ''' and reopening the literal. For example, "a;b" becomes "a]+CHR(59)+[b", so wrapping it in
    ''' brackets yields "[a]+CHR(59)+[b]".
    ''' </summary>
    Public Function sanitize(ByVal x As String) As String
        Dim sanatizationTrio As New Dictionary(Of String, sanatizationInfo)
        sanatizationTrio.Add("5af24b09115d4f8a9e1bef1935af4984", New sanatizationInfo() With {.originalValue = "[", .sanatizedValue = "]+CHR(91)+["})
        sanatizationTrio.Add("c858d7f213ce47968d83d4c4999b9069", New sanatizationInfo() With {.originalValue = "]", .sanatizedValue = "]+CHR(93)+["})
        sanatizationTrio.Add("661d9a9aa67b4056889da14114548241", New sanatizationInfo() With {.originalValue = "?", .sanatizedValue = "]+CHR(63)+["})
        sanatizationTrio.Add("23c674f5c10f44dc9850dc72697d0699", New sanatizationInfo() With {.originalValue = ";", .sanatizedValue = "]+CHR(59)+["})

        ' Two passes are needed because the replacement texts themselves contain "[" and "]".
        ' Swapping each character for its key first means no entry can rewrite another entry's
        ' replacement. The keys must not occur in the input text.
        For Each p In sanatizationTrio
            x = x.Replace(p.Value.originalValue, p.Key)
        Next

        For Each p In sanatizationTrio
            x = x.Replace(p.Key, p.Value.sanatizedValue)
        Next
        ' A CRLF, a lone CR and a lone LF each become one CRLF in the same literal-breaking form.
        ' For example, "a\nb" and "a\r\nb" both yield "a]+CHR(13)+CHR(10)+[b".
        x = System.Text.RegularExpressions.Regex.Replace(x, "\r\n?|\n", "]+CHR(13)+CHR(10)+[")
        Return x
    End Function
    ''' <summary>
    ''' Works like CopyImgDoc, but handles only the .SOT companions under both names, with the same
    ''' return rules.
    ''' </summary>
    Public Function CopyGenDoc(ByVal Source As String, ByVal Target As String, ByRef Log As RichTextBox) As Boolean
        Try
            'copy doc file
            If Not IO.File.Exists(Target) Then
                If IO.File.Exists(Source) Then
                    IO.File.Copy(Source, Target, True)
                    Log.SelectionColor = Color.Green
                    Log.AppendText(vbTab & vbTab & "Document " & Source & " copied" & vbCrLf)
                Else
                    Log.SelectionColor = Color.Red
                    Log.AppendText(vbTab & vbTab & "Document " & Source & " Missing" & vbCrLf)
                End If
            Else
                Log.SelectionColor = Color.Blue
                Log.AppendText(vbTab & vbTab & "Document " & Target & " Already exist" & vbCrLf)
            End If
            If Not IO.File.Exists(Target & ".SOT") Then
                If IO.File.Exists(Source & ".SOT") Then
                    IO.File.Copy(Source & ".SOT", Target & ".SOT", True)
                    Log.SelectionColor = Color.Green
                    Log.AppendText(vbTab & vbTab & "Document thumbnail copied" & vbCrLf)
                End If
            End If
            ' Source and Target are passed ByVal, so trimming them here changes only the local
            ' copies. The same four-character rule and short-path failure apply as in CopyImgDoc.
            Target = Target.Substring(0, Target.Length - 4)
            Source = Source.Substring(0, Source.Length - 4)

            If Not IO.File.Exists(Target & ".SOT") Then
                If IO.File.Exists(Source & ".SOT") Then
                    IO.File.Copy(Source & ".SOT", Target & ".SOT", True)
                    Log.SelectionColor = Color.Green
                    Log.AppendText(vbTab & vbTab & "Document thumbnail copied" & vbCrLf)
                End If
            End If
            Return True
        Catch ex As Exception
            Log.SelectionColor = Color.Red
            Log.AppendText("Error:" & ex.ToString & vbCrLf)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Removes a folder. It looks up the FOLDER row in the main database and deletes its documents
    ''' through DeleteDocs. Only when that returns True does it delete the row and then the folder's
    ''' directory under DocPath. A missing row is logged and still returns True. Errors are logged
    ''' and return False.
    ''' </summary>
    Public Function DeleteFLD(ByVal Fld_id As String, ByRef Log As RichTextBox) As Boolean
        Dim recFLD As New ADODB.Recordset
        Dim cmdFLD As New ADODB.Command
        Dim UNCSource As String
        Dim VisibleID As String
        Try

            cmdFLD.ActiveConnection = g_ManagerApplication.DB_Connection
            cmdFLD.Parameters.Append(cmdFLD.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, Fld_id))
            cmdFLD.CommandText = "select * from FOLDER where FLD_ID=?"
            recFLD.Open(cmdFLD, , ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If Not recFLD.EOF Then
                Log.AppendText(vbCrLf)
                Log.AppendText("============================================" & vbCrLf)
                Log.AppendText("Removing archived folder  ID# (" & StrNull(recFLD.Fields("VISIBLE_ID").Value) & ") from databases" & vbCrLf)
                Log.AppendText("============================================" & vbCrLf)
                Log.AppendText(vbCrLf)
                ' If DeleteDocs returns False, the row and the directory are kept, yet the method
                ' still returns True.
                If DeleteDocs(Fld_id, StrNull(recFLD.Fields("LOCATION").Value), Log) Then
                    'delete everything in document table
                    UNCSource = StrNull(recFLD.Fields("LOCATION").Value)
                    VisibleID = StrNull(recFLD.Fields("VISIBLE_ID").Value)

                    recFLD.Delete()
                    recFLD.UpdateBatch()
                    ' A non-empty directory is logged and kept, even though its FOLDER row is
                    ' already gone.
                    If System.IO.Directory.Exists(DocPath & "\" & UNCSource) AndAlso System.IO.Directory.GetFileSystemEntries(DocPath & "\" & UNCSource).Length > 0 Then
                        Log.AppendText("============================================" & vbCrLf)
                        Log.SelectionColor = Color.Red
                        Log.AppendText("Folder  ID# (" & VisibleID & ") cannot be deleted, folder is not empty" & vbCrLf)
                        Log.AppendText("============================================" & vbCrLf)
                    Else
                        ' Directory.Delete without recursion removes only an empty directory. A
                        ' directory that does not exist is reported as deleted.
                        If System.IO.Directory.Exists(DocPath & "\" & UNCSource) Then System.IO.Directory.Delete(DocPath & "\" & UNCSource)
                        Log.AppendText("============================================" & vbCrLf)
                        Log.AppendText("Folder  ID# (" & VisibleID & ") was deleted" & vbCrLf)
                        Log.AppendText("============================================" & vbCrLf)
                    End If
                    Log.AppendText(vbCrLf)
                End If
            Else
                Log.SelectionColor = Color.Beige
                Log.AppendText("Folder: ID# (" & Fld_id & ") Cannot be deleted, missing" & vbCrLf)
            End If
            recFLD.Close()
            Return True
        Catch ex As Exception
            Log.SelectionColor = Color.Red
            Log.AppendText("Error:" & ex.ToString & vbCrLf)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Creates volinfo.dbf in Location through cnArchive, with the same columns as the ARCVOL table
    ''' of the main database, unless the file already exists. Location must end with a path
    ''' separator because the file name is appended directly. Errors are shown in a message box and
    ''' return False.
    ''' </summary>
    Private Function CreateVolInfo(ByVal cnArchive As ADODB.Connection, ByVal Location As String) As Boolean
        Dim cmdTemp As ADODB.Command
        Dim fld As ADODB.Field
        Dim rcTemp As ADODB.Recordset
        Dim tableDef As String
        Try
            If System.IO.File.Exists(Location & "volinfo.dbf") Then
                Return True
            End If
            cmdTemp = New ADODB.Command

            tableDef = ""

            rcTemp = New ADODB.Recordset
            rcTemp.Open("ARCVOL", g_ManagerApplication.DB_Connection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdTable)

            ' The first field opens the parenthesis and later fields add a comma, so two fields
            ' give "(NAME1 type1, NAME2 type2)", with each type text taken from GetFieldType.
            For Each fld In rcTemp.Fields
                If tableDef <> "" Then
                    tableDef = tableDef & ", "
                Else
                    tableDef = tableDef & "("
                End If
                tableDef = tableDef & fld.Name & " " & GetFieldType(fld)
            Next
            rcTemp.Close()
            tableDef = tableDef & ")"
            'The volinfo.dbf  is used by archive media to identify the media id. The ARCHIVE code stores the lowest volume id stored on that media.
            'No need to store volume info here.

            cmdTemp.CommandText = "CREATE DBF '" & Location & "volinfo.dbf'" & tableDef
            cmdTemp.ActiveConnection = cnArchive
            cmdTemp.Execute()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Works like CreateVolInfo, but builds voldat.dbf from the ARCDAT table, with the same
    ''' skip-if-present and error rules.
    ''' </summary>
    Private Function CreateVolDat(ByVal cnArchive As ADODB.Connection, ByVal Location As String) As Boolean
        Dim cmdTemp As ADODB.Command
        Dim fld As ADODB.Field
        Dim rcTemp As ADODB.Recordset
        Dim tableDef As String
        Try
            If System.IO.File.Exists(Location & "voldat.dbf") Then
                Return True
            End If
            cmdTemp = New ADODB.Command

            tableDef = ""
            rcTemp = New ADODB.Recordset
            rcTemp.Open("ARCDAT", g_ManagerApplication.DB_Connection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdTable)

            For Each fld In rcTemp.Fields
                If tableDef <> "" Then
                    tableDef = tableDef & ", "
                Else
                    tableDef = tableDef & "("
                End If
                tableDef = tableDef & fld.Name & " " & GetFieldType(fld)
            Next
            rcTemp.Close()

            tableDef = tableDef & ")"
            cmdTemp.CommandText = "CREATE DBF '" & Location & "voldat.dbf'" & tableDef
            cmdTemp.ActiveConnection = cnArchive
            cmdTemp.Execute()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Return False
    End Function
End Class
