' Starts the archive tool. It creates and starts the Manager and reads the database and document
' folders from an ini file. It then checks a licence value and, after a login that grants the
' ARCHIVE right, runs frmArchive. The paths and the Manager are module-level so that later code
' can read them, which means Main must run before MaxDocumentSize. Helpers measure documents and
' folders, and small classes pair names with values.
Imports SONETManager
Imports IniFile
Imports ADODB
Module mdlMain
    Public DBPath As String
    Public DocPath As String
    Public g_ManagerApplication As Manager
    Public frArchive As frmArchive
    Public Const KEYSEED As Short = 1579
    Public Const KEYPASSWORD As String = "<license-file-password>"
    Private m_compID As Integer
    ''' <summary>
    ''' Filled by pp_lfopen through its ByRef argument, then passed to pp_getvarnum.
    ''' </summary>
    Private m_lfhandle As Integer
    Sub Main()

        Dim settingsPath As String
        g_ManagerApplication = New Manager(Application.StartupPath)
        Debug.Print("Startup Path: " & Application.StartupPath)
        g_ManagerApplication.Start(Application.StartupPath)

        'located in an ini file
        If System.IO.File.Exists(Application.StartupPath & "\settings.ini") Then
            settingsPath = Application.StartupPath & "\settings.ini"
        Else
            settingsPath = Environment.GetEnvironmentVariable("public") & "\second opinion\settings.ini"
        End If
        Debug.Print("Settings Path: " & settingsPath)
        Dim inffile As New IniFile.IniFile(settingsPath, False)
        Dim Objkeys As ArrayList
        Dim ObjEnum As IEnumerator
        'get the DB Path
        Objkeys = inffile.GetKeys("Locations")
        ObjEnum = Objkeys.GetEnumerator
        Do While ObjEnum.MoveNext
            Select Case LCase(ObjEnum.Current.Name)
                Case LCase("DatabasePath")
                    DBPath = ObjEnum.Current.value
            End Select
        Loop
        ' Reset rewinds the same enumerator so the second pass sees every key again.
        ObjEnum.Reset()
        Do While ObjEnum.MoveNext
            Select Case LCase(ObjEnum.Current.Name)
                Case LCase("DocumentPath")
                    DocPath = ObjEnum.Current.value
            End Select
        Loop

        ' Both keys must be present and non-empty, because a Nothing or empty path makes Substring
        ' throw. A trailing backslash is added, so C:\Data becomes C:\Data\.
        If Not DocPath.Substring(DocPath.Length - 1) = "\" Then
            DocPath = DocPath & "\"
        End If
        If Not DBPath.Substring(DBPath.Length - 1) = "\" Then
            DBPath = DBPath & "\"
        End If
        Debug.Print("Database Path: " & DBPath)
        Debug.Print("Document Path: " & DocPath)

        ' Only a licence value of 0 continues. Any other value, including -1 when the licence file
        ' cannot be read, shows the restriction message and Main returns.
        If GetLicenceRestrict(DBPath) = 0 Then
            'we need to verify that the user has right to ARCHIVE
            Dim OLogin As New frmManagerLogin
            ' Cancelling the login ends Main with no message. The rights check reads the current
            ' user from the Manager's SecurityManager.
            If OLogin.ShowDialog = Windows.Forms.DialogResult.OK Then
                If g_ManagerApplication.SecurityManager.User.HasRight("ARCHIVE") Then
                    frArchive = New frmArchive()
                    ' Application.Run blocks until frmArchive closes, and then Main ends.
                    Application.Run(frArchive)
                Else
                    MsgBox("You do not have enought rights to archive", MsgBoxStyle.Information)
                End If
            End If
        Else
            'restirct to exit
            MsgBox("Your version of software is running with restrictions", MsgBoxStyle.Information)
        End If
    End Sub

    ''' <summary>
    ''' Returns the first user-defined number from manager.lf8 under dbPath. It returns -1 if the
    ''' file does not open or an exception is raised.
    ''' </summary>
    Public Function GetLicenceRestrict(ByVal dbPath As String) As Integer
        Dim retval As Integer
        Dim value As Integer
        Dim bIs64 As Boolean
        ' Pointer size tells whether the process runs as 64-bit (8 bytes) or 32-bit (4 bytes). The
        ' calls with the extra True argument bind to the KEYLIB64 declarations in mdlPPKey.
        If IntPtr.Size = 8 Then
            bIs64 = True
        ElseIf IntPtr.Size = 4 Then
            bIs64 = False
        End If
        Try
            If bIs64 Then
                retval = pp_lfopen(dbPath & "\manager.lf8", 128, 1, KEYPASSWORD, m_lfhandle, True)
            Else
                retval = pp_lfopen(dbPath & "\manager.lf8", 128, 1, KEYPASSWORD, m_lfhandle)
            End If
            ' 1 equals PP_SUCCESS in mdlPPKey.
            If retval = 1 Then
                Debug.Write("Success")
                If bIs64 Then
                    retval = pp_getvarnum(m_lfhandle, VAR_UDEF_NUM_1, value, True)
                Else
                    retval = pp_getvarnum(m_lfhandle, VAR_UDEF_NUM_1, value)
                End If
                Return value
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Return -1
    End Function


    ''' <summary>
    ''' Turns a database field into text. DBNull gives an empty string, and anything else is
    ''' converted and trimmed, so "  A1 " gives "A1".
    ''' </summary>
    Public Function StrNull(ByVal Val As Object) As String
        If Val Is System.DBNull.Value Then
            Return ""
        Else
            Return CStr(Val).Trim
        End If
    End Function


    Public Class IDLocation
        Public ID As String
        Public Location As String
        Public Sub New(ByVal _ID As String, ByVal _Location As String)
            ID = _ID
            Location = _Location
        End Sub
    End Class


    ''' <summary>
    ''' Returns the largest size in bytes among the existing files of folder Fld_id. Each path is
    ''' DocPath, then FldLocation, a backslash and the row's LOCATION. Missing files are skipped, no
    ''' rows gives 0, and an error gives -1 after a message.
    ''' </summary>
    Public Function MaxDocumentSize(ByVal Fld_id As String, ByVal FldLocation As String) As Long
        Dim cmd As New ADODB.Command
        Dim rs As ADODB.Recordset
        Dim FileLong As Long = 0
        Try


            cmd.ActiveConnection = g_ManagerApplication.DB_Connection
            ' FLD_ID is bound to the ? placeholder as a 24-character fixed char parameter instead
            ' of being concatenated into the SQL.
            cmd.Parameters.Append(cmd.CreateParameter("FLD_ID", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 24, Fld_id))
            cmd.CommandText = "select * from XDOC where FLD_ID=?"
            rs = cmd.Execute
            Dim FullPath As String
            While Not rs.EOF
                FullPath = DocPath & FldLocation & "\" & StrNull(rs.Fields("LOCATION").Value)

                If System.IO.File.Exists(FullPath) Then
                    Dim FileInf As New System.IO.FileInfo(FullPath)
                    ' Keeps a running maximum, so sizes 10, 40 and 25 leave FileLong at 40.
                    If FileLong < FileInf.Length Then
                        FileLong = FileInf.Length
                    End If
                End If

                rs.MoveNext()
            End While
            rs.Close()
            Return FileLong
        Catch ex As Exception
            ' rs is still Nothing if Execute itself failed, hence the check.
            If Not rs Is Nothing Then rs.Close()
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Adds the sizes of the files in DirPath and, by recursion, those in every subfolder. An error
    ''' while reading DirPath returns -1.
    ''' </summary>
    Public Function GetDirectorySize(ByVal DirPath As String) As Long
        Dim TotalSize As Long = 0
        Try
            For Each oFile As System.IO.FileInfo In New System.IO.DirectoryInfo(DirPath).GetFiles
                TotalSize += oFile.Length
            Next
            For Each oDir As System.IO.DirectoryInfo In New System.IO.DirectoryInfo(DirPath).GetDirectories
                TotalSize += GetDirectorySize(oDir.FullName)
            Next
        Catch ex As Exception
            Debug.Write(ex.ToString)
            Return -1
        End Try
        Return TotalSize
    End Function
    ''' <summary>
    ''' Pairs a long display name with a short name object, plus an optional data type and size.
    ''' ToString shows "short - long".
    ''' </summary>
    Public Class ListValue
        Private myShortName As Object
        Private myLongName As String
        Private myType As String
        Private mySize As Integer
        Public Sub New(ByVal strlongName As String, ByVal strShortName As Object, ByVal Type As DataTypeEnum, ByVal Size As Integer)
            myShortName = strShortName
            myLongName = strlongName
            myType = Type
            mySize = Size
        End Sub
        Public Sub New(ByVal strlongName As String, ByVal strShortName As Object)
            myShortName = strShortName
            myLongName = strlongName
        End Sub
        Public Property Size() As Integer
            Get
                Return mySize
            End Get
            Set(ByVal Value As Integer)
                mySize = Value
            End Set
        End Property
        Public ReadOnly Property Type() As DataTypeEnum
            Get
                Return myType
            End Get
        End Property
        Public ReadOnly Property ShortName() As Object
            Get
                Return myShortName
            End Get
        End Property
        Public ReadOnly Property LongName() As String
            Get
                Return myLongName
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return ShortName & " - " & LongName
        End Function

    End Class

    Public Class ListItem
        Private mvar_Text As String
        Private mvar_Value As String

        Public Sub New(ByVal _Text As String, ByVal _Value As String)
            mvar_Text = _Text
            mvar_Value = _Value
        End Sub

        Public Property Text() As String
            Get
                Return mvar_Text
            End Get
            Set(ByVal Value As String)
                mvar_Text = Value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return mvar_Value
            End Get
            Set(ByVal Value As String)
                mvar_Value = Value
            End Set
        End Property
    End Class
End Module
