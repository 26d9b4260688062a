' Plain stand-in of the host's Manager (the host program is not rebuilt): it opens the host's tables
' named by settings.ini, keeps the signed-in user and hands out new ids.
Imports Microsoft.Win32

Namespace SONETManager
    Public Class Manager
        ''' <summary>
        ''' The Manager that Start ran last; the sign-in dialog signs its user in there.
        ''' </summary>
        Friend Shared Started As Manager

        Public ReadOnly DB_Connection As New ADODB.Connection
        Public ReadOnly SecurityManager As New SecurityManager
        Public ReadOnly SystemUtility As New SystemUtility
        Friend SettingsPath As String
        Private ReadOnly mvar_Path As String

        Public Sub New(ByVal Path As String)
            mvar_Path = Path
        End Sub

        ''' <summary>
        ''' Opens DB_Connection on [Locations] DatabasePath of the settings.ini beside the program,
        ''' and makes the vendor key HKCU\Software\MiteRen that the host's installer would make.
        ''' </summary>
        Public Sub Start(ByVal Path As String)
            SettingsPath = Path & "\settings.ini"
            For Each Key As IniFile.IniKey In New IniFile.IniFile(SettingsPath, False).GetKeys("Locations")
                If LCase(Key.Name) = "databasepath" Then
                    DB_Connection.Open("Driver={Microsoft Visual FoxPro Driver};UID=;PWD=;SourceDB=" & Key.Value & ";SourceType=DBF;Exclusive=No;BackgroundFetch=Yes;Collate=Machine;Null=No;Deleted=Yes;")
                End If
            Next
            Registry.CurrentUser.CreateSubKey("Software\MiteRen").Close()
            Started = Me
        End Sub
    End Class

    Public Class SecurityManager
        Public User As SOUser
    End Class

    ''' <summary>
    ''' A user of [Users] in settings.ini, written as name=RIGHT,RIGHT,...
    ''' </summary>
    Public Class SOUser
        Public ReadOnly Usr_nm As String
        Public ReadOnly Usr_id As String
        Private ReadOnly mvar_Rights As String()

        Public Sub New(ByVal Usr_nm As String, ByVal Usr_id As String, ByVal Rights As String)
            Me.Usr_nm = Usr_nm
            Me.Usr_id = Usr_id
            mvar_Rights = Rights.ToUpper.Split(","c)
        End Sub

        Public Function HasRight(ByVal Name As String) As Boolean
            For Each Right As String In mvar_Rights
                If Right.Trim = Name.ToUpper Then Return True
            Next
            Return False
        End Function
    End Class

    Public Class SystemUtility
        ''' <summary>
        ''' A new unique id of 24 characters, the width of the id columns.
        ''' </summary>
        Public Function GetGlobalID() As String
            Return Guid.NewGuid.ToString("N").Substring(0, 24).ToUpper
        End Function
    End Class

    Public Class Document
        Public Doc_id As String
        Public Fld_id As String
        Public Location As String
        Public Descript As String
    End Class
End Namespace
