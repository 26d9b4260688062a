' Plain stand-in of the host's sign-in dialog (sign-in is not rebuilt): a user name, OK and Cancel.
' The users and their rights are the [Users] section of settings.ini, as name=RIGHT,RIGHT,...
Imports System.Windows.Forms

Namespace SONETManager
    Public Class frmManagerLogin
        Inherits Form

        Public WithEvents tbUser As New TextBox
        Public WithEvents btnOK As New Button
        Public WithEvents btnCancel As New Button

        Public Sub New()
            Dim lblUser As New Label
            lblUser.Text = "User name"
            lblUser.SetBounds(12, 15, 70, 20)
            tbUser.SetBounds(90, 12, 180, 20)
            btnOK.Text = "OK"
            btnOK.SetBounds(114, 44, 75, 24)
            btnCancel.Text = "Cancel"
            btnCancel.DialogResult = DialogResult.Cancel
            btnCancel.SetBounds(195, 44, 75, 24)
            Controls.AddRange(New Control() {lblUser, tbUser, btnOK, btnCancel})
            AcceptButton = btnOK
            CancelButton = btnCancel
            ClientSize = New System.Drawing.Size(284, 80)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterScreen
            Text = "Sign in"
        End Sub

        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
            Dim Users As ArrayList = New IniFile.IniFile(Manager.Started.SettingsPath, False).GetKeys("Users")
            For i As Integer = 0 To Users.Count - 1
                Dim Key As IniFile.IniKey = Users(i)
                If tbUser.Text.Trim <> "" AndAlso LCase(Key.Name) = LCase(tbUser.Text.Trim) Then
                    Manager.Started.SecurityManager.User = New SOUser(Key.Name, CStr(i + 1), Key.Value)
                    DialogResult = DialogResult.OK
                    Return
                End If
            Next
            MessageBox.Show("Unknown user name", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Sub
    End Class
End Namespace
