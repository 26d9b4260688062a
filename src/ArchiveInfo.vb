''' <summary>
''' Describes one archive volume as a root path plus a volume name, which is built from an optional
''' prefix and a four-digit volume number. The volume, database and document folder paths are all
''' derived from these, and they are recomputed on every read.
''' </summary>
Public Class ArchiveInfo
    Public ArchRootPath As String
    Public Description As String

    Public ArchiveVolID As String
    Public ArchiveVolSetID As String
    Public ArchiveVolNamePrefix As String
    Public ArchiveVolNumber As Short = 1

    Public ReadOnly Property ArchFullPath() As String
        Get
            ' ArchRootPath is joined without a separator, so it must end with a backslash.
            Return Me.ArchRootPath & Me.ArchiveVolName & "\"
        End Get
    End Property

    Public ReadOnly Property DBPath() As String
        Get
            Return Me.ArchRootPath & Me.ArchiveVolName & "\database\"
        End Get
    End Property

    Public ReadOnly Property DocPath() As String
        Get
            Return Me.ArchRootPath & Me.ArchiveVolName & "\document\"
        End Get
    End Property

    Public ReadOnly Property ArchiveVolName() As String
        Get
            ' In VB a Nothing prefix also equals "", so it falls back to "Disk". For example,
            ' volume 7 yields "Disk0007".
            If Me.ArchiveVolNamePrefix = "" Then
                Return String.Format("Disk{0:0000}", Me.ArchiveVolNumber)
            Else
                Return String.Format("{0}{1:0000}", Me.ArchiveVolNamePrefix, Me.ArchiveVolNumber)
            End If
        End Get
    End Property

    Public cnArchive As Object = Nothing
    Sub New()
    End Sub
End Class
