' Sets up a wizard-style form whose buttons take their images from the toolbar image list on the
' default frmArchive instance.
Imports System.Data.OleDb
Imports ADODB
Imports SONETManager
Public Class frmWiz

    Private Sub frmWiz_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Indices refer to positions in frmArchive's ilToolbar, so reordering that list changes
        ' these icons.
        btnRestore.Image = frmArchive.ilToolbar.Images(3)
        btnArchive.Image = frmArchive.ilToolbar.Images(1)
        btnFullList.Image = frmArchive.ilToolbar.Images(6)
        btnVolList.Image = frmArchive.ilToolbar.Images(5)
        ' Prefixing vbCrLf pushes each caption down one line.
        btnFullList.Text = vbCrLf + "Full Archive List"
        btnRestore.Text = vbCrLf + "Restore"
        btnArchive.Text = vbCrLf + "Archive"
    End Sub

    Private Sub btnRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestore.Click

    End Sub

    Private Sub btnArchive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnArchive.Click

    End Sub
End Class
