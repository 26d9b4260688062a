' Fills the advanced search grid as a user does: a table chosen in the list, then for a row a
' click on each cell, the field and condition picked from their lists and the value typed.
Friend Module Search
    Private Sub Pick(ByVal cb As ComboBox, ByVal LongName As String)
        For i As Integer = 0 To cb.Items.Count - 1
            If CType(cb.Items(i), ListValue).LongName = LongName Then cb.SelectedIndex = i
        Next
        UI.Raise(cb, "OnSelectionChangeCommitted", EventArgs.Empty)
    End Sub

    Private Sub ClickCell(ByVal s As SearchForm, ByVal Row As Integer, ByVal Column As Integer)
        Dim x As Integer = 5
        For c As Integer = 0 To Column - 1
            x += s.lvFields.Columns(c).Width
        Next
        s.lvFields.Focus()
        Application.DoEvents()
        UI.Raise(s.lvFields, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, x, s.lvFields.Items(Row).Bounds.Top + 2, 0))
    End Sub

    ''' <summary>
    ''' The user leaves the value cell for the grid, which checks the value.
    ''' </summary>
    Public Sub Leave(ByVal s As SearchForm)
        s.lvFields.Focus()
        Application.DoEvents()
    End Sub

    Public Sub Table(ByVal s As SearchForm, ByVal Name As String)
        Pick(s.cbTables, Name)
    End Sub

    Public Sub Condition(ByVal s As SearchForm, ByVal Row As Integer, ByVal Field As String, ByVal Cond As String, ByVal Value As String)
        ClickCell(s, Row, 0)
        Pick(s.cbFields, Field)
        ClickCell(s, Row, 1)
        Pick(s.cbCond, Cond)
        ClickCell(s, Row, 2)
        s.tbValue.Text = Value
        Leave(s)
    End Sub
End Module
