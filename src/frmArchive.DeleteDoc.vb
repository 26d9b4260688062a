' Deletes one archived document, chosen by the DOCTYPE field of the current row of rsSecData.
' DeleteDOC handles known types with DELETE statements on the shared database connection, hands
' SOFORM01 and CTRIAGE rows to DeleteSOFormDoc and DeleteTriage, and for any other type removes
' files on disk through DelGenDoc. It builds a file path from DocPath, Location and DocLocation
' before it checks the type, but only the fallback branch uses that path. Each step writes a line
' to the RichTextBox passed in as Log. Both functions catch every exception, log it in red and
' return False, so the caller learns of a failure only from the Boolean result and the log.
Imports System.IO

Partial Public Class frmArchive
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True when the branch for the row's type finishes without an exception. It returns
    ''' False when DelGenDoc reports failure or when any step throws. Deletes that ran before a
    ''' failure stay done, because this method opens no transaction.
    ''' </summary>
    Private Function DeleteDOC(ByVal rsSecData As ADODB.Recordset, ByVal Location As String, ByVal DocLocation As String, ByRef Log As RichTextBox) As Boolean
        ' One command object serves the whole call. Each branch appends exactly one parameter, so
        ' the single "?" placeholder in every statement binds to that value.
        Dim cmd As New ADODB.Command
        Dim DirPath As String

        Try
            ' Uses the application-wide connection, so the deletes share its session state with
            ' the rest of the program.
            cmd.ActiveConnection = g_ManagerApplication.DB_Connection
            ' The path is DocPath, Location and DocLocation joined by backslashes. For example,
            ' DocPath "D:\Arc", Location "L1" and DocLocation "f.pdf" give "D:\Arc\L1\f.pdf". No
            ' separator is trimmed, so a DocPath ending in "\" produces a doubled backslash.
            DirPath = DocPath
            DirPath = DirPath & "\" & Location & "\"
            DirPath = DirPath & DocLocation
            ' The match is on exact, case-sensitive strings, and any value not listed below falls
            ' through to the file-deletion branch.
            Select Case StrNull(rsSecData.Fields("DOCTYPE").Value)
                Case "MED01"
                    ' MED01 rows are keyed by FLD_ID, while every other table here is keyed by
                    ' DOC_ID. The value is sent as a fixed-length 24-character adChar parameter.
                    cmd.Parameters.Append(cmd.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, rsSecData.Fields("FLD_ID").Value))
                    cmd.CommandText = "delete from MED01 where FLD_ID=?"
                    cmd.Execute()
                    ' The success lines do not set SelectionColor, so they keep whatever colour
                    ' the log currently has.
                    Log.AppendText(vbTab & "MED01: Successfully deleted" & vbNewLine)
                Case "CONS01"
                    cmd.Parameters.Append(cmd.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, rsSecData.Fields("DOC_ID").Value))
                    cmd.CommandText = "delete from CONS01 where DOC_ID=?"
                    cmd.Execute()
                    Log.AppendText(vbTab & "CONS01: Successfully deleted" & vbNewLine)
                Case "REFER01"
                    cmd.Parameters.Append(cmd.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, rsSecData.Fields("DOC_ID").Value))
                    cmd.CommandText = "delete from REFER01 where DOC_ID=?"
                    cmd.Execute()
                    Log.AppendText(vbTab & "REFER01: Successfully deleted" & vbNewLine)
                Case "ASGENHRA"
                    ' The five annotation tables come first and the form's own table comes last.
                    ' Each row type from here through ASFORMPE repeats this pattern and changes
                    ' only that last table name.
                    Dim TableList As New List(Of String)
                    Dim Table As String
                    TableList.Add("allannotations")
                    TableList.Add("lesionannotations")
                    TableList.Add("lesionannotationspvs")
                    TableList.Add("biopsyannotations")
                    TableList.Add("biopsyannotationspvs")
                    TableList.Add("asgenhra")
                    ' The parameter is appended once, before the loop. Each pass changes only
                    ' CommandText, so every statement reuses the same DOC_ID binding.
                    cmd.Parameters.Append(cmd.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, rsSecData.Fields("DOC_ID").Value))
                    For Each Table In TableList
                        ' The table name is concatenated into the SQL text, but it only ever comes
                        ' from the fixed list above. DOC_ID is the one value that travels as a
                        ' parameter.
                        cmd.CommandText = "delete from " & Table & " where DOC_ID=?"
                        ' If a delete throws partway through the list, the earlier tables have
                        ' already lost their rows and the later ones have not been touched.
                        cmd.Execute()
                        ' A line is logged after each table even when the delete matched no rows,
                        ' because Execute's affected-row count is not read.
                        Log.AppendText(vbTab & Table & ": Successfully deleted" & vbNewLine)
                    Next
                Case "ASDIAGRAM"
                    Dim TableList As New List(Of String)
                    Dim Table As String
                    TableList.Add("allannotations")
                    TableList.Add("lesionannotations")
                    TableList.Add("lesionannotationspvs")
                    TableList.Add("biopsyannotations")
                    TableList.Add("biopsyannotationspvs")
                    ' This branch differs from ASGENHRA only in this final table name.
                    TableList.Add("asdiagram")
                    cmd.Parameters.Append(cmd.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, rsSecData.Fields("DOC_ID").Value))
                    For Each Table In TableList
                        cmd.CommandText = "delete from " & Table & " where DOC_ID=?"
                        cmd.Execute()
                        Log.AppendText(vbTab & Table & ": Successfully deleted" & vbNewLine)
                    Next
                Case "ASFORM"
                    Dim TableList As New List(Of String)
                    Dim Table As String
                    TableList.Add("allannotations")
                    TableList.Add("lesionannotations")
                    TableList.Add("lesionannotationspvs")
                    TableList.Add("biopsyannotations")
                    TableList.Add("biopsyannotationspvs")
                    TableList.Add("asform")
                    ' The same DOC_ID parameter is bound once and reused for all six tables in
                    ' this branch too.
                    cmd.Parameters.Append(cmd.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, rsSecData.Fields("DOC_ID").Value))
                    For Each Table In TableList
                        cmd.CommandText = "delete from " & Table & " where DOC_ID=?"
                        cmd.Execute()
                        Log.AppendText(vbTab & Table & ": Successfully deleted" & vbNewLine)
                    Next
                Case "ASFORM1"
                    Dim TableList As New List(Of String)
                    Dim Table As String
                    TableList.Add("allannotations")
                    TableList.Add("lesionannotations")
                    TableList.Add("lesionannotationspvs")
                    TableList.Add("biopsyannotations")
                    TableList.Add("biopsyannotationspvs")
                    TableList.Add("asform1")
                    cmd.Parameters.Append(cmd.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, rsSecData.Fields("DOC_ID").Value))
                    For Each Table In TableList
                        cmd.CommandText = "delete from " & Table & " where DOC_ID=?"
                        cmd.Execute()
                        Log.AppendText(vbTab & Table & ": Successfully deleted" & vbNewLine)
                    Next
                Case "ASFORM6MMA"
                    Dim TableList As New List(Of String)
                    Dim Table As String
                    TableList.Add("allannotations")
                    TableList.Add("lesionannotations")
                    TableList.Add("lesionannotationspvs")
                    TableList.Add("biopsyannotations")
                    TableList.Add("biopsyannotationspvs")
                    TableList.Add("asform6mma")
                    cmd.Parameters.Append(cmd.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, rsSecData.Fields("DOC_ID").Value))
                    For Each Table In TableList
                        cmd.CommandText = "delete from " & Table & " where DOC_ID=?"
                        cmd.Execute()
                        Log.AppendText(vbTab & Table & ": Successfully deleted" & vbNewLine)
                    Next
                Case "ASFORM6MTA"
                    Dim TableList As New List(Of String)
                    Dim Table As String
                    TableList.Add("allannotations")
                    TableList.Add("lesionannotations")
                    TableList.Add("lesionannotationspvs")
                    TableList.Add("biopsyannotations")
                    TableList.Add("biopsyannotationspvs")
                    ' The five shared annotation tables are again cleared before the form-specific
                    ' table.
                    TableList.Add("asform6mta")
                    cmd.Parameters.Append(cmd.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, rsSecData.Fields("DOC_ID").Value))
                    For Each Table In TableList
                        cmd.CommandText = "delete from " & Table & " where DOC_ID=?"
                        cmd.Execute()
                        Log.AppendText(vbTab & Table & ": Successfully deleted" & vbNewLine)
                    Next
                Case "ASFORMAHHA"
                    Dim TableList As New List(Of String)
                    Dim Table As String
                    TableList.Add("allannotations")
                    TableList.Add("lesionannotations")
                    TableList.Add("lesionannotationspvs")
                    TableList.Add("biopsyannotations")
                    TableList.Add("biopsyannotationspvs")
                    TableList.Add("asformahha")
                    cmd.Parameters.Append(cmd.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, rsSecData.Fields("DOC_ID").Value))
                    For Each Table In TableList
                        cmd.CommandText = "delete from " & Table & " where DOC_ID=?"
                        cmd.Execute()
                        Log.AppendText(vbTab & Table & ": Successfully deleted" & vbNewLine)
                    Next
                Case "ASFORMCHRR"
                    Dim TableList As New List(Of String)
                    Dim Table As String
                    TableList.Add("allannotations")
                    TableList.Add("lesionannotations")
                    TableList.Add("lesionannotationspvs")
                    TableList.Add("biopsyannotations")
                    TableList.Add("biopsyannotationspvs")
                    TableList.Add("asformchrr")
                    cmd.Parameters.Append(cmd.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, rsSecData.Fields("DOC_ID").Value))
                    For Each Table In TableList
                        cmd.CommandText = "delete from " & Table & " where DOC_ID=?"
                        cmd.Execute()
                        Log.AppendText(vbTab & Table & ": Successfully deleted" & vbNewLine)
                    Next
                Case "ASFORMCHSE"
                    Dim TableList As New List(Of String)
                    Dim Table As String
                    TableList.Add("allannotations")
                    TableList.Add("lesionannotations")
                    TableList.Add("lesionannotationspvs")
                    TableList.Add("biopsyannotations")
                    TableList.Add("biopsyannotationspvs")
                    TableList.Add("asformchse")
                    cmd.Parameters.Append(cmd.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, rsSecData.Fields("DOC_ID").Value))
                    For Each Table In TableList
                        cmd.CommandText = "delete from " & Table & " where DOC_ID=?"
                        cmd.Execute()
                        Log.AppendText(vbTab & Table & ": Successfully deleted" & vbNewLine)
                    Next
                Case "ASFORMVMA"
                    Dim TableList As New List(Of String)
                    Dim Table As String
                    TableList.Add("allannotations")
                    TableList.Add("lesionannotations")
                    TableList.Add("lesionannotationspvs")
                    TableList.Add("biopsyannotations")
                    TableList.Add("biopsyannotationspvs")
                    ' This branch follows the same order as the others, with asformvma deleted
                    ' last.
                    TableList.Add("asformvma")
                    cmd.Parameters.Append(cmd.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, rsSecData.Fields("DOC_ID").Value))
                    For Each Table In TableList
                        cmd.CommandText = "delete from " & Table & " where DOC_ID=?"
                        cmd.Execute()
                        Log.AppendText(vbTab & Table & ": Successfully deleted" & vbNewLine)
                    Next
                Case "ASFORMIVA"
                    Dim TableList As New List(Of String)
                    Dim Table As String
                    TableList.Add("allannotations")
                    TableList.Add("lesionannotations")
                    TableList.Add("lesionannotationspvs")
                    TableList.Add("biopsyannotations")
                    TableList.Add("biopsyannotationspvs")
                    TableList.Add("asformiva")
                    cmd.Parameters.Append(cmd.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, rsSecData.Fields("DOC_ID").Value))
                    For Each Table In TableList
                        cmd.CommandText = "delete from " & Table & " where DOC_ID=?"
                        cmd.Execute()
                        Log.AppendText(vbTab & Table & ": Successfully deleted" & vbNewLine)
                    Next
                Case "ASFORMIVATA"
                    Dim TableList As New List(Of String)
                    Dim Table As String
                    TableList.Add("allannotations")
                    TableList.Add("lesionannotations")
                    TableList.Add("lesionannotationspvs")
                    TableList.Add("biopsyannotations")
                    TableList.Add("biopsyannotationspvs")
                    TableList.Add("asformivata")
                    cmd.Parameters.Append(cmd.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, rsSecData.Fields("DOC_ID").Value))
                    For Each Table In TableList
                        cmd.CommandText = "delete from " & Table & " where DOC_ID=?"
                        cmd.Execute()
                        Log.AppendText(vbTab & Table & ": Successfully deleted" & vbNewLine)
                    Next
                Case "ASFORMIVTFTA"
                    Dim TableList As New List(Of String)
                    Dim Table As String
                    TableList.Add("allannotations")
                    TableList.Add("lesionannotations")
                    TableList.Add("lesionannotationspvs")
                    TableList.Add("biopsyannotations")
                    TableList.Add("biopsyannotationspvs")
                    ' Only the last table differs from the earlier AS* branches.
                    TableList.Add("asformivtfta")
                    cmd.Parameters.Append(cmd.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, rsSecData.Fields("DOC_ID").Value))
                    For Each Table In TableList
                        cmd.CommandText = "delete from " & Table & " where DOC_ID=?"
                        cmd.Execute()
                        Log.AppendText(vbTab & Table & ": Successfully deleted" & vbNewLine)
                    Next
                Case "ASFORMPE"
                    Dim TableList As New List(Of String)
                    Dim Table As String
                    TableList.Add("allannotations")
                    TableList.Add("lesionannotations")
                    TableList.Add("lesionannotationspvs")
                    TableList.Add("biopsyannotations")
                    TableList.Add("biopsyannotationspvs")
                    ' This is the last branch built on the six-table pattern.
                    TableList.Add("asformpe")
                    cmd.Parameters.Append(cmd.CreateParameter("DOC_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, rsSecData.Fields("DOC_ID").Value))
                    For Each Table In TableList
                        cmd.CommandText = "delete from " & Table & " where DOC_ID=?"
                        cmd.Execute()
                        Log.AppendText(vbTab & Table & ": Successfully deleted" & vbNewLine)
                    Next
                Case "SOFORM01"
                    ' This branch passes the connection along with the FLD_ID, DOC_ID and
                    ' TEMPLATEID fields. Its result is not checked, so DeleteDOC returns True once
                    ' the call comes back without an exception.
                    DeleteSOFormDoc(g_ManagerApplication.DB_Connection, rsSecData.Fields("FLD_ID").Value, rsSecData.Fields("DOC_ID").Value, rsSecData.Fields("TEMPLATEID").Value, Log)
                Case "CTRIAGE"
                    ' As with SOFORM01, this branch neither builds a command nor uses DirPath, and
                    ' only an exception can make it return False.
                    DeleteTriage(rsSecData.Fields("FLD_ID").Value, rsSecData.Fields("DOC_ID").Value, Log)
                Case Else
                    ' An empty DocLocation skips file removal entirely and the method still
                    ' returns True. A non-empty DocLocation deletes the document file and its
                    ' companion files.
                    If DocLocation <> "" Then
                        ' Only this branch can return False without an exception, and it does so
                        ' when DelGenDoc itself caught one.
                        If DelGenDoc(DirPath, Log) = False Then
                            Return False
                        End If
                    End If
            End Select
            ' This is reached after every branch that did not throw, including types that needed
            ' no work.
            Return True
        Catch ex As Exception
            ' Setting the selection colour before appending makes the error text red in the log.
            Log.SelectionColor = Color.Red
            Log.AppendText("Error:" & ex.ToString & vbNewLine)
        End Try
        ' This is reached only after the Catch block has logged an error.
        Return False
    End Function

    ''' <summary>
    ''' Removes a document file plus its .SOT thumbnail and .SOA annotation files, logging each
    ''' removal. A missing main file is logged in red but does not stop the companion checks, and
    ''' the function still returns True. It returns False only when an exception is raised, and any
    ''' files already deleted by then stay deleted.
    ''' </summary>
    Public Function DelGenDoc(ByVal Source As String, ByRef Log As RichTextBox) As Boolean
        Dim TmpSource As String
        Try
            'Delete the Document
            If File.Exists(Source) Then
                ' File.Delete can throw, for example when the file is in use or access is denied.
                ' The exception jumps to the Catch block, so the companion files are not checked.
                File.Delete(Source)
                Log.SelectionColor = Color.Green
                Log.AppendText(vbTab & vbTab & "Document " & Source & " deleted" & vbNewLine)
            Else
                ' Only the red log line marks the missing file, because execution continues and
                ' the result is still True.
                Log.SelectionColor = Color.Red
                Log.AppendText(vbTab & vbTab & "Document " & Source & " Missing" & vbNewLine)
            End If
            ' The first thumbnail name keeps the full file name, so "x.pdf" looks for "x.pdf.SOT".
            If File.Exists(Source & ".SOT") Then
                File.Delete(Source & ".SOT")
                Log.SelectionColor = Color.Green
                Log.AppendText(vbTab & vbTab & "Document thumbnail deleted" & vbNewLine)
            End If
            ' This strips the last four characters on the assumption of a dot plus a three-letter
            ' extension. "D:\Arc\L1\x.pdf" becomes "D:\Arc\L1\x", so the checks below look for
            ' "x.SOT" and "x.SOA". A four-letter extension such as ".tiff" leaves a trailing dot,
            ' giving "x..SOT". A Source shorter than four characters makes Substring throw, which
            ' ends in the Catch block.
            TmpSource = Source.Substring(0, Source.Length - 4)
            'Some old archives had the extension in the thumbnail filename
            If File.Exists(TmpSource & ".SOT") Then
                File.Delete(TmpSource & ".SOT")
                Log.SelectionColor = Color.Green
                Log.AppendText(vbTab & vbTab & "Document thumbnail deleted" & vbNewLine)
            End If
            ' The annotations file is named the same way as the first thumbnail, with ".SOA"
            ' appended to the full file name.
            If File.Exists(Source & ".SOA") Then
                File.Delete(Source & ".SOA")
                Log.SelectionColor = Color.Green
                Log.AppendText(vbTab & vbTab & "Document annotations deleted" & vbNewLine)
            End If
            'Some old archives had the annotations in the filename
            If File.Exists(TmpSource & ".SOA") Then
                ' Both annotation names are checked independently, so if both forms exist, both
                ' are deleted and two lines are logged.
                File.Delete(TmpSource & ".SOA")
                Log.SelectionColor = Color.Green
                Log.AppendText(vbTab & vbTab & "Document annotations deleted" & vbNewLine)
            End If
            ' True means no exception occurred, not that any file was actually found or removed.
            Return True
        Catch ex As Exception
            ' The whole exception text, including its stack trace, goes to the log in red.
            Log.SelectionColor = Color.Red
            Log.AppendText("Error:" & ex.ToString & vbNewLine)
        End Try
        Return False
    End Function
End Class
