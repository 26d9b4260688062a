''' <summary>
''' Form whose constructor only runs InitializeComponent; its label click handler is empty.
''' </summary>
Public Class frmProgres

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub lblMsg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblMsg.Click

    End Sub
End Class
