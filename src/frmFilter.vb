''' <summary>
''' First step of the archive: the criteria that ShowFoldersList(0) turns into the folder query.
''' </summary>
Public Class frmFilter

    ''' <summary>
    ''' True when "All folders" is checked, which leaves every criterion out.
    ''' </summary>
    Public ReadOnly Property Active() As Boolean
        Get
            Return cbAll.Checked
        End Get
    End Property

    Private Sub frmFilter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FillList(cbSite, "SRC_STE_ID")
        FillList(cbStatus, "STATUS")
    End Sub

    ''' <summary>
    ''' Lists the distinct values of one FOLDER column after an empty item that stands for any value.
    ''' </summary>
    Private Sub FillList(ByVal cb As ComboBox, ByVal Column As String)
        Dim cmd As New ADODB.Command
        Dim rs As ADODB.Recordset
        cb.Items.Clear()
        cb.Items.Add(New ListItem("(any)", ""))
        Try
            cmd.ActiveConnection = g_ManagerApplication.DB_Connection
            cmd.CommandText = "select " & Column & " from FOLDER group by " & Column
            rs = cmd.Execute
            While Not rs.EOF
                Dim Value As String = StrNull(rs.Fields(Column).Value)
                If Value <> "" Then cb.Items.Add(New ListItem(Value, Value))
                rs.MoveNext()
            End While
        Catch ex As Exception
            Debug.Write(ex.ToString)
        End Try
        cb.SelectedIndex = 0
    End Sub
End Class
