''' <summary>
''' Shows the log of an archive or a restore and keeps it as DocPath\logs\&lt;RT.Tag&gt;, the LOGPATH
''' that ArcVolRecord stores for the volume.
''' </summary>
Public Class frmLog
    Public RT As RichTextBox

    Private Sub frmLog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RT.ReadOnly = True
        RT.SetBounds(8, 8, ClientSize.Width - 16, ClientSize.Height - 48)
        RT.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Controls.Add(RT)
        Try
            If Not IO.Directory.Exists(DocPath & "logs") Then IO.Directory.CreateDirectory(DocPath & "logs")
            RT.SaveFile(DocPath & "logs\" & CStr(RT.Tag), RichTextBoxStreamType.RichText)
        Catch ex As Exception
            MsgBox("The log could not be saved: " & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub
End Class
