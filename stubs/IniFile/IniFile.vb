' Stand-in of the host's IniFile reader, with only what the program calls: the file is parsed by
' the ini-parser-netstandard package, and each key of a section comes back with its Name and Value.
Imports IniParser
Imports IniParser.Model

Namespace IniFile
    Public Class IniFile
        Private ReadOnly mvar_Data As IniData

        ''' <summary>
        ''' The host's reader takes a second flag; the program always passes False and nothing here
        ''' depends on it.
        ''' </summary>
        Public Sub New(ByVal FileName As String, ByVal Flag As Boolean)
            mvar_Data = New FileIniDataParser().ReadFile(FileName)
        End Sub

        ''' <summary>
        ''' The keys of one section in file order, each an IniKey; a missing section gives an empty list.
        ''' </summary>
        Public Function GetKeys(ByVal Section As String) As ArrayList
            Dim Keys As New ArrayList
            If mvar_Data.Sections.ContainsSection(Section) Then
                For Each Key As KeyData In mvar_Data.Sections(Section)
                    Keys.Add(New IniKey(Key.KeyName, Key.Value))
                Next
            End If
            Return Keys
        End Function
    End Class

    Public Class IniKey
        Public ReadOnly Name As String
        Public ReadOnly Value As String

        Public Sub New(ByVal Name As String, ByVal Value As String)
            Me.Name = Name
            Me.Value = Value
        End Sub
    End Class
End Namespace
