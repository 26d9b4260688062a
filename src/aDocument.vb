Public Class aDocument
    Inherits SONETManager.Document
    Public DocSize As Int64 = 0
    ''' <summary>
    ''' Sets members inherited from Document; DocSize stays 0.
    ''' </summary>
    Sub New(ByVal Doc_id As String, ByVal Fld_id As String, ByVal Location As String)
        Me.Location = Location
        Me.Doc_id = Doc_id
        Me.Fld_id = Fld_id
    End Sub
End Class
