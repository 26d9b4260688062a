''' <summary>
''' Restore confirmation: lists the names of the folders about to be restored.
''' </summary>
Public Class frmFldList

    Public Sub New(ByVal FldArr As ArrayList)
        MyBase.New()
        InitializeComponent()
        lbFlds.Items.AddRange(FldArr.ToArray)
    End Sub
End Class
