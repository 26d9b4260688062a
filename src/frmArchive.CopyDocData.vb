' Copies one archived document, and any tables and files it needs, from a source database and
' folder tree to a target one. CopyDocData reads the document's folder location and its XDOC row,
' builds the source and destination paths, and then picks a copy routine from the DOCTYPE value.
' CopySOFormDoc is one of those routines: it copies a form's definition row into FORMDEF, then the
' form's data row. Both methods report progress and errors in the same RichTextBox and return
' False to their caller on any failure, so a caller can stop or skip the document.
Imports System.IO
Imports ADODB

Partial Public Class frmArchive
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True when the document was handled, and also when XDOC has no row for it. Returns
    ''' False when a table-creation or copy helper reports failure, or when any exception is raised;
    ''' exceptions are logged in red. Both lookups run against DBFrom; DBTo and DBPathTo are only
    ''' passed on to the helpers.
    ''' </summary>
    Private Function CopyDocData(ByVal DBFrom As ADODB.Connection, ByVal DBTo As ADODB.Connection, ByVal DOC_ID As String, ByVal FLD_ID As String, ByVal PathFrom As String, ByVal PathTo As String, ByVal DBPathTo As String, ByRef Log As RichTextBox, Action As String, ArchPath As String) As Boolean
        Dim cmd As New ADODB.Command
        Dim rs As ADODB.Recordset
        Dim strDOCPath, strDestinationPath, strFolderLoc As String
        Dim DocType As String

        Try
            cmd.ActiveConnection = DBFrom
            ' The parameter binds positionally to the single "?" in the folder query below. It is
            ' sent as a fixed-length 24-character value.
            cmd.Parameters.Append(cmd.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, FLD_ID))

            cmd.CommandText = "select * from FOLDER where FLD_ID=?"
            rs = cmd.Execute
            ' If FOLDER has no row for FLD_ID, reading a field at EOF raises an ADO error. The
            ' Catch turns that into a False result before any path or folder is touched.
            strFolderLoc = StrNull(rs.Fields("LOCATION").Value)

            ' A fresh command starts with an empty Parameters collection; reusing the old one
            ' would leave FLD_ID bound to the first "?". The two Appends must stay in the same
            ' order as the placeholders: DOC_ID first, then FLD_ID.
            cmd = Nothing
            cmd = New ADODB.Command
            cmd.ActiveConnection = DBFrom
            cmd.Parameters.Append(cmd.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, DOC_ID))
            cmd.Parameters.Append(cmd.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, FLD_ID))

            cmd.CommandText = "select * from XDOC where DOC_ID=? and FLD_ID=?"
            rs = cmd.Execute

            'Calculate paths
            ' A document missing from XDOC has no location; nothing is copied for it below.
            Dim strDocLoc As String = If(rs.EOF, "", StrNull(rs.Fields("LOCATION").Value))
            Dim strFromPath As String
            Dim strToPath As String
            strToPath = PathTo
            ' PathFrom is used as given, so it must already end with a backslash. For example,
            ' "D:\Data\" with folder location "F1" gives "D:\Data\F1\".
            strFromPath = PathFrom & strFolderLoc & "\"

            ' Only the destination root gets a trailing backslash added: "E:\Arch" becomes
            ' "E:\Arch\" and then "E:\Arch\F1\". An empty PathTo makes Substring throw, and the
            ' method returns False.
            If strToPath.Substring(strToPath.Length - 1) <> "\" Then strToPath += "\"
            strToPath += strFolderLoc & "\"

            ' The destination folder is created as soon as the folder row is found, even if the
            ' document is then missing or has no file to copy.
            If Not Directory.Exists(strToPath) Then Directory.CreateDirectory(strToPath)

            ' When strDocLoc is empty, both paths are just the folder paths. The generic file
            ' branch at the end is guarded against that case.
            strDOCPath = strFromPath & strDocLoc
            strDestinationPath = strToPath & strDocLoc

            ' A missing XDOC row skips all copying and still reaches Return True. Each branch
            ' below tests DOCTYPE as an exact, case-sensitive string.
            If Not rs.EOF Then
                DocType = StrNull(rs.Fields("DOCTYPE").Value)
                ' Both image types go to the same file copy. This branch checks no result, so only
                ' an exception can make it fail the document.
                If DocType = "IMAGE" OrElse DocType = "IMAGEM" Then
                    CopyImgDoc(strDOCPath, strDestinationPath, Log)
                ElseIf DocType = "MED01" Then
                    'Create Med01 table
                    If Not CreateTable(DBTo, DBPathTo, "MED01") Then Return False
                    ' The target table is created first so that the row copy has somewhere to go.
                    ' Either helper returning False ends the whole document with False.
                    If Not CopyMed01Doc(DBFrom, DBTo, FLD_ID, DOC_ID, Log) Then Return False
                ElseIf DocType = "REFER01" Then
                    'Create Refer01 table
                    If Not CreateTable(DBTo, DBPathTo, "REFER01") Then Return False
                    If Not CopyGenXDoc("REFER01", DBFrom, DBTo, FLD_ID, DOC_ID, Log) Then Return False
                ElseIf DocType = "CONS01" Then
                    'Create Cons01 table
                    If Not CreateTable(DBTo, DBPathTo, "CONS01") Then Return False
                    If Not CopyGenXDoc("CONS01", DBFrom, DBTo, FLD_ID, DOC_ID, Log) Then Return False
                ElseIf DocType = "SOFORM01" Then
                    ' No CreateTable here, because CopySOFormDoc creates its own form and FORMDEF
                    ' tables. The XDOC row's TEMPLATEID tells it which form definition to use.
                    If Not CopySOFormDoc(DBFrom, DBTo, FLD_ID, DOC_ID, StrNull(rs.Fields("TEMPLATEID").Value), Log) Then Return False
                ElseIf DocType = "CTRIAGE" Then
                    ' This type is copied by action and archive path rather than through the two
                    ' connections.
                    If Not CopyCTriageDoc(Action, ArchPath, FLD_ID, DOC_ID, Log) Then Return False
                ElseIf DocType = "ASGENHRA" Then
                    ' Each annotation-diagram type uses the same five annotation tables plus one
                    ' table named after the type in lower case. The tables are created and copied
                    ' in list order. The first failure returns False and leaves the tables already
                    ' copied in place in DBTo.
                    Dim tableList = New List(Of String)
                    tableList.Add("allannotations")
                    tableList.Add("lesionannotations")
                    tableList.Add("lesionannotationspvs")
                    tableList.Add("biopsyannotations")
                    tableList.Add("biopsyannotationspvs")
                    tableList.Add("asgenhra")
                    For Each table In tableList
                        If Not CreateTable(DBTo, DBPathTo, table) Then Return False
                        If Not CopyGenXDoc(table, DBFrom, DBTo, FLD_ID, DOC_ID, Log) Then Return False
                    Next
                ElseIf DocType = "ASDIAGRAM" Then
                    ' Same five annotation tables as above; only the last, type-specific table
                    ' differs.
                    Dim tableList = New List(Of String)
                    tableList.Add("allannotations")
                    tableList.Add("lesionannotations")
                    tableList.Add("lesionannotationspvs")
                    tableList.Add("biopsyannotations")
                    tableList.Add("biopsyannotationspvs")
                    tableList.Add("asdiagram")
                    For Each table In tableList
                        If Not CreateTable(DBTo, DBPathTo, table) Then Return False
                        If Not CopyGenXDoc(table, DBFrom, DBTo, FLD_ID, DOC_ID, Log) Then Return False
                    Next
                ElseIf DocType = "ASFORM" Then
                    ' Same pattern: five shared annotation tables, then "asform".
                    Dim tableList = New List(Of String)
                    tableList.Add("allannotations")
                    tableList.Add("lesionannotations")
                    tableList.Add("lesionannotationspvs")
                    tableList.Add("biopsyannotations")
                    tableList.Add("biopsyannotationspvs")
                    tableList.Add("asform")
                    For Each table In tableList
                        If Not CreateTable(DBTo, DBPathTo, table) Then Return False
                        If Not CopyGenXDoc(table, DBFrom, DBTo, FLD_ID, DOC_ID, Log) Then Return False
                    Next
                ElseIf DocType = "ASFORM1" Then
                    Dim tableList = New List(Of String)
                    tableList.Add("allannotations")
                    tableList.Add("lesionannotations")
                    tableList.Add("lesionannotationspvs")
                    tableList.Add("biopsyannotations")
                    tableList.Add("biopsyannotationspvs")
                    tableList.Add("asform1")
                    For Each table In tableList
                        If Not CreateTable(DBTo, DBPathTo, table) Then Return False
                        If Not CopyGenXDoc(table, DBFrom, DBTo, FLD_ID, DOC_ID, Log) Then Return False
                    Next
                ElseIf DocType = "ASFORM6MMA" Then
                    Dim tableList = New List(Of String)
                    tableList.Add("allannotations")
                    tableList.Add("lesionannotations")
                    tableList.Add("lesionannotationspvs")
                    tableList.Add("biopsyannotations")
                    tableList.Add("biopsyannotationspvs")
                    tableList.Add("asform6mma")
                    For Each table In tableList
                        If Not CreateTable(DBTo, DBPathTo, table) Then Return False
                        If Not CopyGenXDoc(table, DBFrom, DBTo, FLD_ID, DOC_ID, Log) Then Return False
                    Next
                ElseIf DocType = "ASFORM6MTA" Then
                    ' Same pattern, ending with the "asform6mta" table.
                    Dim tableList = New List(Of String)
                    tableList.Add("allannotations")
                    tableList.Add("lesionannotations")
                    tableList.Add("lesionannotationspvs")
                    tableList.Add("biopsyannotations")
                    tableList.Add("biopsyannotationspvs")
                    tableList.Add("asform6mta")
                    For Each table In tableList
                        If Not CreateTable(DBTo, DBPathTo, table) Then Return False
                        If Not CopyGenXDoc(table, DBFrom, DBTo, FLD_ID, DOC_ID, Log) Then Return False
                    Next
                ElseIf DocType = "ASFORMAHHA" Then
                    Dim tableList = New List(Of String)
                    tableList.Add("allannotations")
                    tableList.Add("lesionannotations")
                    tableList.Add("lesionannotationspvs")
                    tableList.Add("biopsyannotations")
                    tableList.Add("biopsyannotationspvs")
                    tableList.Add("asformahha")
                    For Each table In tableList
                        If Not CreateTable(DBTo, DBPathTo, table) Then Return False
                        If Not CopyGenXDoc(table, DBFrom, DBTo, FLD_ID, DOC_ID, Log) Then Return False
                    Next
                ElseIf DocType = "ASFORMCHRR" Then
                    Dim tableList = New List(Of String)
                    tableList.Add("allannotations")
                    tableList.Add("lesionannotations")
                    tableList.Add("lesionannotationspvs")
                    tableList.Add("biopsyannotations")
                    tableList.Add("biopsyannotationspvs")
                    tableList.Add("asformchrr")
                    For Each table In tableList
                        If Not CreateTable(DBTo, DBPathTo, table) Then Return False
                        If Not CopyGenXDoc(table, DBFrom, DBTo, FLD_ID, DOC_ID, Log) Then Return False
                    Next
                ElseIf DocType = "ASFORMCHSE" Then
                    ' Same pattern, ending with the "asformchse" table.
                    Dim tableList = New List(Of String)
                    tableList.Add("allannotations")
                    tableList.Add("lesionannotations")
                    tableList.Add("lesionannotationspvs")
                    tableList.Add("biopsyannotations")
                    tableList.Add("biopsyannotationspvs")
                    tableList.Add("asformchse")
                    For Each table In tableList
                        If Not CreateTable(DBTo, DBPathTo, table) Then Return False
                        If Not CopyGenXDoc(table, DBFrom, DBTo, FLD_ID, DOC_ID, Log) Then Return False
                    Next
                ElseIf DocType = "ASFORMVMA" Then
                    Dim tableList = New List(Of String)
                    tableList.Add("allannotations")
                    tableList.Add("lesionannotations")
                    tableList.Add("lesionannotationspvs")
                    tableList.Add("biopsyannotations")
                    tableList.Add("biopsyannotationspvs")
                    tableList.Add("asformvma")
                    For Each table In tableList
                        If Not CreateTable(DBTo, DBPathTo, table) Then Return False
                        If Not CopyGenXDoc(table, DBFrom, DBTo, FLD_ID, DOC_ID, Log) Then Return False
                    Next
                ElseIf DocType = "ASFORMIVA" Then
                    Dim tableList = New List(Of String)
                    tableList.Add("allannotations")
                    tableList.Add("lesionannotations")
                    tableList.Add("lesionannotationspvs")
                    tableList.Add("biopsyannotations")
                    tableList.Add("biopsyannotationspvs")
                    tableList.Add("asformiva")
                    For Each table In tableList
                        If Not CreateTable(DBTo, DBPathTo, table) Then Return False
                        If Not CopyGenXDoc(table, DBFrom, DBTo, FLD_ID, DOC_ID, Log) Then Return False
                    Next
                ElseIf DocType = "ASFORMIVATA" Then
                    ' Same pattern, ending with the "asformivata" table.
                    Dim tableList = New List(Of String)
                    tableList.Add("allannotations")
                    tableList.Add("lesionannotations")
                    tableList.Add("lesionannotationspvs")
                    tableList.Add("biopsyannotations")
                    tableList.Add("biopsyannotationspvs")
                    tableList.Add("asformivata")
                    For Each table In tableList
                        If Not CreateTable(DBTo, DBPathTo, table) Then Return False
                        If Not CopyGenXDoc(table, DBFrom, DBTo, FLD_ID, DOC_ID, Log) Then Return False
                    Next
                ElseIf DocType = "ASFORMIVTFTA" Then
                    Dim tableList = New List(Of String)
                    tableList.Add("allannotations")
                    tableList.Add("lesionannotations")
                    tableList.Add("lesionannotationspvs")
                    tableList.Add("biopsyannotations")
                    tableList.Add("biopsyannotationspvs")
                    tableList.Add("asformivtfta")
                    For Each table In tableList
                        If Not CreateTable(DBTo, DBPathTo, table) Then Return False
                        If Not CopyGenXDoc(table, DBFrom, DBTo, FLD_ID, DOC_ID, Log) Then Return False
                    Next
                ElseIf DocType = "ASFORMPE" Then
                    ' Same pattern, ending with the "asformpe" table.
                    Dim tableList = New List(Of String)
                    tableList.Add("allannotations")
                    tableList.Add("lesionannotations")
                    tableList.Add("lesionannotationspvs")
                    tableList.Add("biopsyannotations")
                    tableList.Add("biopsyannotationspvs")
                    tableList.Add("asformpe")
                    For Each table In tableList
                        If Not CreateTable(DBTo, DBPathTo, table) Then Return False
                        If Not CopyGenXDoc(table, DBFrom, DBTo, FLD_ID, DOC_ID, Log) Then Return False
                    Next

                ElseIf strDocLoc <> "" Then
                    ' Any other document type is treated as a plain file and copied only when XDOC
                    ' gives it a location. A type with an empty location copies nothing and still
                    ' succeeds.
                    CopyGenDoc(strDOCPath, strDestinationPath, Log)
                End If
            End If
            Return True

        Catch ex As Exception
            ' The colour is set before appending so the error text shows in red. It is not reset,
            ' so later log text keeps this colour until another call changes it.
            Log.SelectionColor = Color.Red
            Log.AppendText("Error:" & ex.ToString & vbNewLine)
        End Try
        ' Reached only through the Catch; every successful path returned True above.
        Return False
    End Function

    ''' <summary>
    ''' Copies the form definition for TemplateID, if the target lacks it, and then the document's
    ''' row from the form's data table, if the target lacks that row. An existing target row counts
    ''' as success and nothing is overwritten. Returns False on a failed table creation, a failed
    ''' definition copy, or any exception.
    ''' </summary>
    Private Function CopySOFormDoc(ByVal DBFrom As ADODB.Connection, ByVal DBTo As ADODB.Connection, ByVal FLD_ID As String, ByVal DOC_ID As String, ByVal TemplateID As String, ByRef Log As RichTextBox) As Boolean
        Dim cmd As New ADODB.Command
        Dim fld As ADODB.Field
        Dim Rs, RsTo As ADODB.Recordset
        Dim strTable As String

        Try

            ' DefaultDatabase is used as a directory path here. Without a FORMDEF.dbf file in the
            ' source directory, there is nothing to look up and the document is counted as copied.
            If Not File.Exists(DBFrom.DefaultDatabase & "\FORMDEF.dbf") Then Return True

            cmd.ActiveConnection = DBFrom
            ' Template IDs are bound as 36-character fixed-length values, while the document and
            ' folder IDs below use 24.
            cmd.Parameters.Append(cmd.CreateParameter("TEMPLATEID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 36, TemplateID))
            cmd.CommandText = "select * from FORMDEF where TEMPLATEID=?"
            Rs = cmd.Execute
            ' The FORMDEF row names the table that holds this form's data. A missing row makes the
            ' field read throw, which returns False.
            strTable = StrNull(Rs.Fields("TABLENAME").Value)

            ' Both the form's data table and FORMDEF must exist in the target before either is
            ' queried or written below. The path passed is the target's DefaultDatabase plus a
            ' backslash.
            If Not CreateTable(DBTo, DBTo.DefaultDatabase & "\", strTable) Then Return False
            If Not CreateTable(DBTo, DBTo.DefaultDatabase & "\", "FORMDEF") Then Return False

            cmd = Nothing
            cmd = New ADODB.Command
            cmd.ActiveConnection = DBTo
            'Check if Form already exist
            cmd.Parameters.Append(cmd.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 36, TemplateID))
            cmd.CommandText = "select * from FORMDEF where TEMPLATEID=?"
            Rs = cmd.Execute

            ' Copying the definition only when the target has none keeps repeated archives from
            ' adding duplicate FORMDEF rows.
            If Rs.EOF Then
                RsTo = New ADODB.Recordset
                ' adCmdTable opens FORMDEF as a table. The keyset cursor and optimistic locking
                ' make the recordset updatable for adding rows.
                RsTo.Open("FORMDEF", DBTo, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, CommandTypeEnum.adCmdTable)
                ' The definition is read from DBFrom, the side the document comes from. A failed
                ' copy fails the document.
                If Not CopyForm(RsTo, DBFrom, TemplateID, Log) Then
                    RsTo.Close()
                    Return False
                End If
                RsTo.Close()
                RsTo = Nothing
            End If

            cmd = Nothing
            cmd = New ADODB.Command
            cmd.ActiveConnection = DBTo
            'Check if document already exist
            cmd.Parameters.Append(cmd.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, DOC_ID))
            cmd.Parameters.Append(cmd.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, FLD_ID))
            ' The table name comes from FORMDEF and is joined into the SQL text, since only values
            ' can be "?" parameters.
            cmd.CommandText = "select * from " & strTable & " where DOC_ID=? and FLD_ID=?"
            Rs = cmd.Execute

            ' The data row is copied only when the target lacks it for this DOC_ID and FLD_ID
            ' pair.
            If Rs.EOF Then
                cmd = Nothing
                cmd = New ADODB.Command
                cmd.ActiveConnection = DBFrom
                cmd.Parameters.Append(cmd.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, DOC_ID))
                cmd.Parameters.Append(cmd.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, FLD_ID))
                cmd.CommandText = "select * from " & strTable & " where DOC_ID=? and FLD_ID=?"
                Rs = cmd.Execute

                ' If the source has no data row, the method only logs that fact. It then falls
                ' through to the success message and returns True.
                If Not Rs.EOF Then
                    RsTo = New ADODB.Recordset
                    RsTo.Open(strTable, DBTo, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, CommandTypeEnum.adCmdTable)
                    ' AddNew starts a pending row that the field loop fills; nothing reaches the
                    ' table until Update.
                    RsTo.AddNew()
                    ' Every source column is copied by name. The target table must have each of
                    ' these columns, or the assignment throws and the method returns False
                    ' (the Catch closes RsTo).
                    For Each fld In Rs.Fields
                        RsTo.Fields(fld.Name).Value = fld.Value
                    Next
                    ' Update commits the new row to the target table before the recordset is
                    ' closed.
                    RsTo.Update()
                    RsTo.Close()
                    RsTo = Nothing
                Else
                    Log.AppendText(vbTab & vbTab & "Document SOFORM is Missing" & vbNewLine)
                End If
            Else
                ' Blue marks the already-present case in the log; this path returns without the
                ' success message.
                Log.SelectionColor = Color.Blue
                Log.AppendText(vbTab & "SOForm: Already exist" & vbNewLine)
                Return True
            End If
            ' Reached both after a row was copied and after a missing source row was logged.
            Log.AppendText(vbTab & "SOForm: successfully created" & vbNewLine)
            Return True
        Catch ex As Exception
            ' Exceptions here are logged in the current colour with no "Error:" prefix, and the
            ' method returns False. A target recordset still open is closed, its new row dropped.
            Log.AppendText(ex.ToString & vbNewLine)
            ' RsTo is set only once a target recordset has been opened. CancelUpdate discards a
            ' row started by AddNew that was never committed.
            If RsTo IsNot Nothing Then
                RsTo.CancelUpdate()
                RsTo.Close()
            End If
        End Try
        ' Reached only through the Catch; every non-exception path returns earlier.
        Return False
    End Function

End Class
