' Stand-in replacement of ADO and the Visual FoxPro ODBC driver over .dbf free tables:
' the Connection, which only remembers the folder that holds the tables.
Imports System.IO

Namespace ADODB

    Public Class Connection
        Private mFolder As String

        Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer

        ''' <summary>The SourceDB folder, without a trailing separator.</summary>
        Public ReadOnly Property DefaultDatabase As String
            Get
                Return mFolder
            End Get
        End Property

        ''' <summary>
        ''' Reads SourceDB from the connection string. With SourceType=DBC, SourceDB names the .dbc
        ''' file and the tables are the .dbf files beside it; the .dbc itself is not read.
        ''' </summary>
        Public Sub Open(ByVal ConnectionString As String, Optional ByVal UserID As String = "", Optional ByVal Password As String = "", Optional ByVal Options As Integer = -1)
            Dim source As String = "", sourceType As String = "DBF"
            For Each part As String In ConnectionString.Split(";"c)
                Dim eq As Integer = part.IndexOf("="c)
                If eq < 0 Then Continue For
                Select Case part.Substring(0, eq).Trim().ToUpperInvariant()
                    Case "SOURCEDB" : source = part.Substring(eq + 1).Trim()
                    Case "SOURCETYPE" : sourceType = part.Substring(eq + 1).Trim().ToUpperInvariant()
                End Select
            Next
            source = FixPath(source).TrimEnd(Path.DirectorySeparatorChar)
            If sourceType = "DBC" Then source = Path.GetDirectoryName(source)
            mFolder = source
        End Sub

        ''' <summary>Nothing to release: every statement opens and closes the files it uses.</summary>
        Public Sub Close()
        End Sub

        ''' <summary>Runs one statement; a SELECT gives a Recordset, anything else Nothing.</summary>
        Public Function Execute(ByVal CommandText As String) As Recordset
            Return SqlEngine.Run(Me, CommandText, New List(Of Object))
        End Function

        ''' <summary>The .dbf of a table in the folder, found without regard to letter case.</summary>
        Friend Function TablePath(ByVal name As String) As String
            Dim found As String = FindFile(mFolder, name & ".dbf")
            If found Is Nothing Then Throw New FileNotFoundException("File '" & name & ".dbf' does not exist.")
            Return found
        End Function

        Friend Shared Function FindFile(ByVal folder As String, ByVal fileName As String) As String
            For Each f As String In Directory.GetFiles(folder)
                If String.Equals(Path.GetFileName(f), fileName, StringComparison.OrdinalIgnoreCase) Then Return f
            Next
            Return Nothing
        End Function

        ''' <summary>Callers build paths with backslashes; turn them into this system's separator.</summary>
        Friend Shared Function FixPath(ByVal p As String) As String
            If Path.DirectorySeparatorChar = "\"c Then Return p
            Return p.Replace("\"c, Path.DirectorySeparatorChar)
        End Function
    End Class

End Namespace
