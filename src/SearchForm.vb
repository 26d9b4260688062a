''' <summary>
''' Builds a multi-row search over one table chosen from xsystables, then hands a parameterized
''' query joining that table to folder back to the parent form. Each row of lvFields holds a field,
''' a condition and a value, edited through combo boxes or a text box that MouseUp places over the
''' clicked cell. The editor handlers write into the cell given by the shared lvSelFildItem and
''' Column, and ValValidating blocks new clicks while a value is invalid. Committing a table creates
''' the first row and loads its fields, and committing a field on the last row appends a new blank
''' row. On search, complete rows become " and "-joined conditions, the command goes into the
''' parent's FOrder, and Result is raised.
''' </summary>
Public Class SearchForm
    'Po parent forme ?
    Private mvar_Par As Object
    Public frOwner As frmArchive
    Public Sub New(ByVal Par As Form)
        MyBase.New()
        ' The parent is stored before InitializeComponent, so it is already set when the form is
        ' built.
        mvar_Par = Par
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Raised once a query has been handed to the parent; FldSize carries the state of cbFldSize.
    ''' </summary>
    Public Event Result(ByVal Sender As Object, ByVal FldSize As Boolean)

    Private Sub SearchForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Fills cbTables with one entry per xsystables row, using the description as the shown
        ' text and table_name as the value, then loads the Boolean choices used for Boolean value
        ' cells.
        Dim l_list As ArrayList = New ArrayList, _
        cmd As ADODB.Command = New ADODB.Command, _
        rs As ADODB.Recordset

        Try
            ' The leading "None" entry has an empty ShortName, which
            ' cbTables_SelectionChangeCommitted treats as no table and so creates no rows.
            l_list.Add(New ListValue("None", String.Empty))
            cmd.ActiveConnection = g_ManagerApplication.DB_Connection
            cmd.CommandText = "select * from xsystables"

            rs = cmd.Execute

            While Not rs.EOF
                l_list.Add(New ListValue(StrNull(rs.Fields("Descript").Value), StrNull(rs.Fields("table_name").Value)))
                rs.MoveNext()
            End While

            ' Binding does not build any rows, because rows are created only in
            ' SelectionChangeCommitted, which fires on a user choice and not on binding.
            cbTables.DataSource = l_list
            cbTables.DisplayMember = "LongName"
            cbTables.ValueMember = "ShortName"

            FillBoolVal()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "Load frm")
        End Try

    End Sub

    Private Sub SearchForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        tBound.Enabled = True
    End Sub

    'Zmena tabulky
    Private Sub cbTables_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbTables.SelectedIndexChanged
        ' Any table change returns to the criteria view, the same state btnBack_Click sets.
        lvResult.Visible = False
        lvFields.Visible = True
        btnSearch.Visible = True
        btnOpen.Visible = False
        btnBack.Visible = False
    End Sub

    'Priznak, ze prave sa validuje cell
    Private ValValidating As Boolean = False
    'Aktivny item pre list
    Private lvSelFildItem As ListViewItem
    ''' <summary>
    ''' Cell index of the last click: 0 field, 1 condition, 2 value. Every editor handler writes
    ''' into SubItems(Column) of lvSelFildItem, so both must still describe the open editor.
    ''' </summary>
    Private Column As Int16

    Private Sub lvFields_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvFields.MouseUp

        ' While a value editor has failed validation, clicks are ignored so no other cell can be
        ' opened until the value is corrected.
        If ValValidating Then Exit Sub

        cbFields.Visible = False
        cbCond.Visible = False
        tbValue.Visible = False
        tbValue.Text = String.Empty

        'Ktory riadok
        lvSelFildItem = lvFields.GetItemAt(e.X, e.Y)
        'Ktory column
        Column = -1

        If lvSelFildItem Is Nothing Then Exit Sub

        Dim ColumnLeft As Int16 = 0

        ' Column widths are summed left to right to find the clicked cell. With widths 192, 139
        ' and 268, a click at X=200 gives Column 1 with ColumnLeft 192, and ColumnLeft becomes the
        ' editor's left edge. A click exactly on a border or right of the last column ends the
        ' loop with Column 3, which no Case below handles, so no editor opens.
        For Column = 0 To lvSelFildItem.SubItems.Count - 1
            If e.X > ColumnLeft AndAlso e.X < ColumnLeft + lvFields.Columns(Column).Width Then Exit For
            ColumnLeft = ColumnLeft + lvFields.Columns(Column).Width
        Next

        Dim lastinput As ListValue

        Select Case Column
            Case 0                                      '-----Field-------
                ' The row's Tag holds the ListValue of its chosen field and stays Nothing until a
                ' field is picked.
                lastinput = CType(lvSelFildItem.Tag, ListValue)

                If Not lastinput Is Nothing Then
                    cbFields.SelectedItem = lastinput
                Else
                    cbFields.SelectedItem = Nothing
                End If

                cbFields.Visible = True
                ' The font is read before reparenting and assigned back, so the combo keeps its
                ' own font rather than taking on the list view's.
                Dim f As Font = cbFields.Font

                ' Parenting to lvFields puts Left and Top in the list view's client coordinates,
                ' the same ones ColumnLeft and Bounds use.
                cbFields.Parent = lvFields
                cbFields.Font = f
                cbFields.Left = ColumnLeft
                cbFields.Top = lvSelFildItem.Bounds.Top
                cbFields.Height = lvSelFildItem.Bounds.Height
                cbFields.Width = lvFields.Columns(Column).Width

                cbFields.Focus()
            Case 1                                      '-----What...--------
                ' The condition cell opens only after a field is chosen, since the offered
                ' conditions depend on that field's ADO type.
                lastinput = CType(lvSelFildItem.Tag, ListValue)

                If Not lastinput Is Nothing Then
                    ' The cell text is read before FillCond rebinds cbCond, because
                    ' cbCond_SelectedIndexChanged writes the selected option's LongName into this
                    ' same cell.
                    Dim s As String = lvSelFildItem.SubItems(Column).Text
                    Dim l As ListValue = Nothing

                    FillCond(lastinput.Type)

                    ' Finds the option whose LongName matches the cell. While the cell still reads
                    ' "Select", l stays Nothing and no option is preselected.
                    If s <> "Select" Then
                        For Each l In cbCond.DataSource
                            If l.LongName = s Then
                                Exit For
                            End If
                        Next
                    End If

                    cbCond.SelectedItem = l
                    cbCond.Visible = True
                    Dim f As Font = cbCond.Font

                    cbCond.Parent = lvFields
                    cbCond.Font = f
                    cbCond.Left = ColumnLeft
                    cbCond.Top = lvSelFildItem.Bounds.Top
                    cbCond.Height = lvSelFildItem.Bounds.Height
                    cbCond.Width = lvFields.Columns(Column).Width

                    cbCond.Focus()
                End If

            Case 2                                      '------values-----
                'Datatype
                lastinput = CType(lvSelFildItem.Tag, ListValue)

                ' The value editor follows the field's ADO type: a length-limited text box for
                ' adChar, the True/False combo for adBoolean, and an unlimited text box for the
                ' rest.
                If Not lastinput Is Nothing Then
                    Select Case lastinput.Type
                        Case ADODB.DataTypeEnum.adChar
                            Dim f As Font = tbValue.Font

                            tbValue.Parent = lvFields
                            tbValue.Font = f
                            tbValue.Visible = True
                            ' Size comes from the field's DefinedSize read in FillFields, so a
                            ' char(10) field accepts at most 10 characters.
                            tbValue.MaxLength = lastinput.Size
                            tbValue.Left = ColumnLeft
                            tbValue.Top = lvSelFildItem.Bounds.Top
                            tbValue.Height = lvSelFildItem.Bounds.Height
                            tbValue.Width = lvFields.Columns(Column).Width

                            tbValue.Text = lvSelFildItem.SubItems(Column).Text

                            tbValue.Focus()
                        Case ADODB.DataTypeEnum.adBoolean
                            Dim f As Font = cbbValue.Font

                            cbbValue.Parent = lvFields
                            cbbValue.Font = f
                            cbbValue.Visible = True
                            cbbValue.Left = ColumnLeft
                            cbbValue.Top = lvSelFildItem.Bounds.Top
                            cbbValue.Height = lvSelFildItem.Bounds.Height
                            cbbValue.Width = lvFields.Columns(Column).Width

                            ' An empty cell preselects True (index 0). FillBoolVal puts True at
                            ' index 0 and False at index 1.
                            Select Case lvSelFildItem.SubItems(Column).Text
                                Case String.Empty
                                    cbbValue.SelectedIndex = 0
                                Case "True"
                                    cbbValue.SelectedIndex = 0
                                Case "False"
                                    cbbValue.SelectedIndex = 1
                            End Select
                            cbbValue.Focus()
                        Case Else
                            Dim f As Font = tbValue.Font

                            tbValue.Parent = lvFields
                            tbValue.Font = f
                            tbValue.Visible = True
                            ' Other types take the TextBox's default length, not a char field's.
                            tbValue.MaxLength = 32767
                            tbValue.Left = ColumnLeft
                            tbValue.Top = lvSelFildItem.Bounds.Top
                            tbValue.Height = lvSelFildItem.Bounds.Height
                            tbValue.Width = lvFields.Columns(Column).Width

                            tbValue.Text = lvSelFildItem.SubItems(Column).Text

                            tbValue.Focus()
                    End Select
                End If
        End Select
    End Sub

    'Plnenie poli pre vyhladavanie
    Public Sub FillFields()
        ' Opens the chosen table with select * only to read each field's ADO Type and DefinedSize
        ' from rs_s. xsysfields decides which fields (VQUARY='T') are offered and what description
        ' they show.
        Dim l_list As ArrayList = New ArrayList, _
        cmd As ADODB.Command = New ADODB.Command, _
        rs_s As ADODB.Recordset, _
        rs_t As ADODB.Recordset, _
        lv As ListValue = CType(cbTables.SelectedItem, ListValue)

        'posunutim riadku meni sa tabulka
        If lv Is Nothing Then Exit Sub

        ' Unbinding first means a failed or empty lookup leaves no fields from the previously
        ' chosen table.
        cbFields.DataSource = Nothing

        Try

            cmd.ActiveConnection = g_ManagerApplication.DB_Connection

            cmd.CommandText = "select * from " & lv.ShortName
            rs_s = cmd.Execute

            cmd.CommandText = "select * from xsysfields where table_name in (?) and VQUARY='T'"
            ' The same Command is reused: the first query had no placeholder, and this single
            ' parameter fills the "?" with the table's ShortName.
            cmd.Parameters.Append(cmd.CreateParameter("table_name", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, CStr(lv.ShortName)))
            rs_t = cmd.Execute

            While Not rs_t.EOF
                ' Each field named in xsysfields is looked up in rs_s by name. A name the table
                ' lacks throws, and the Catch shows it.
                l_list.Add(New ListValue( _
                        StrNull(rs_t.Fields("Descript").Value), _
                        StrNull(rs_t.Fields("field_name").Value), _
                        rs_s.Fields(StrNull(rs_t.Fields("field_name").Value)).Type, _
                        rs_s.Fields(StrNull(rs_t.Fields("field_name").Value)).DefinedSize))
                rs_t.MoveNext()
            End While

            ' With no queryable fields, cbFields stays unbound, so the field cell offers nothing
            ' to choose.
            If l_list.Count > 0 Then
                cbFields.DataSource = l_list
                cbFields.DisplayMember = "LongName"
                cbFields.ValueMember = "ShortName"
            End If
            rs_t.Close()
            rs_s.Close()
        Catch ex As Exception
            ' Either recordset is closed only if its query ran before the failure.
            If Not rs_t Is Nothing Then rs_t.Close()
            If Not rs_s Is Nothing Then rs_s.Close()
            MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "Load frm")
        End Try
    End Sub

    ''' <summary>
    ''' Turns a database value into trimmed text with DBNull giving an empty string, so a padded
    ''' char value "ABC   " becomes "ABC".
    ''' </summary>
    Public Function StrNull(ByVal Val As Object) As String
        If Val Is DBNull.Value Then Return String.Empty

        Return Trim(CType(Val, String))
    End Function

    Private Sub FillCond(ByVal Type As ADODB.DataTypeEnum)
        ' "Equal" always comes first. Text types add "Contains", numeric and date/time types add
        ' "More" and "Less", and any other type, such as Boolean, offers only "Equal". Rows
        ' display the LongName, and GetCond maps it back to an operator.
        Dim l_list As ArrayList = New ArrayList

        Try
            l_list.Add(New ListValue("Equal", "="))

            Select Case Type
                Case ADODB.DataTypeEnum.adChar, ADODB.DataTypeEnum.adVarChar, ADODB.DataTypeEnum.adLongVarChar
                    l_list.Add(New ListValue("Contains", "%"))
                Case ADODB.DataTypeEnum.adNumeric, ADODB.DataTypeEnum.adInteger, ADODB.DataTypeEnum.adDBDate, ADODB.DataTypeEnum.adDBTime, ADODB.DataTypeEnum.adDBTimeStamp
                    l_list.Add(New ListValue("More", ">"))
                    l_list.Add(New ListValue("Less", "<"))
            End Select

            cbCond.DataSource = l_list
            cbCond.DisplayMember = "LongName"
            cbCond.ValueMember = "ShortName"
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "Load frm")
        End Try
    End Sub

    Public Sub FillBoolVal()
        ' The order matters: MouseUp selects index 0 for "True" or empty text and index 1 for
        ' "False".
        Dim l_list As ArrayList = New ArrayList

        Try
            l_list.Add(New ListValue("True", True))
            l_list.Add(New ListValue("False", False))
            cbbValue.DataSource = l_list
            cbbValue.DisplayMember = "LongName"
            cbbValue.ValueMember = "ShortName"
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "FillBoolVal")
        End Try
    End Sub

    Private Sub cbFields_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbFields.LostFocus
        ' Clearing lvSelFildItem stops cbFields_SelectedIndexChanged from writing into a row after
        ' the editor has closed.
        If cbFields.Visible Then
            lvSelFildItem = Nothing
            cbFields.Visible = False
        End If
    End Sub

    Private Sub cbFields_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cbFields.SelectionChangeCommitted
        Dim _val As ListValue = CType(cbFields.SelectedItem, ListValue)

        ' Column is 0 here, so Column + 1 and Column + 2 are the condition and value cells. When
        ' the field text changes they are reset, since the old condition and value may not fit the
        ' new field's type.
        If lvSelFildItem.SubItems(Column).Text <> _val.LongName Then
            lvSelFildItem.SubItems(Column + 1).Text = "Select"
            lvSelFildItem.SubItems(Column + 2).Text = String.Empty
        End If

        lvSelFildItem.SubItems(Column).Text = _val.LongName
        lvSelFildItem.Tag = _val
        lvSelFildItem.BackColor = Drawing.Color.White

        cbFields.Visible = False

        ' Committing a field on the last row appends a fresh blank row. With rows 0 and 1, a
        ' commit on row 1 adds row 2, while a commit on row 0 adds nothing.
        If lvFields.Items.Count - 1 = lvFields.Items.IndexOf(lvSelFildItem) Then
            Dim lv As ListViewItem = lvFields.Items.Add("Select")

            lv.SubItems.Add("Select")
            lv.SubItems.Add("")
        End If
    End Sub

    Private Sub cbFields_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbFields.SelectedIndexChanged
        Dim _val As ListValue = CType(cbFields.SelectedItem, ListValue)

        ' Rebinding in FillFields and the clearing in LostFocus can leave either reference Nothing
        ' when this event fires.
        If lvSelFildItem Is Nothing OrElse _val Is Nothing Then Exit Sub

        lvSelFildItem.SubItems(Column).Text = _val.LongName
        lvSelFildItem.Tag = _val
    End Sub

    Private Sub cbCond_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cbCond.SelectionChangeCommitted
        Dim _val As ListValue = CType(cbCond.SelectedItem, ListValue)

        lvSelFildItem.SubItems(Column).Text = _val.LongName

        cbCond.Visible = False
    End Sub


    Private Sub tbValue_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbValue.Validated
        If Not tbValue.Visible Then Exit Sub
        ' Validated follows only a Validating that did not cancel, so only text accepted by
        ' lvValidate reaches the cell.
        lvSelFildItem.SubItems(Column).Text = tbValue.Text

        tbValue.Text = String.Empty
        tbValue.Visible = False
    End Sub

    Private Sub tbValue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbValue.TextChanged

    End Sub

    Private Function ConvValue(ByVal Val As String, ByVal Type As ADODB.DataTypeEnum) As String
        Select Case Type
            Case ADODB.DataTypeEnum.adNumeric, ADODB.DataTypeEnum.adInteger
                Return Val
            Case ADODB.DataTypeEnum.adDBDate, ADODB.DataTypeEnum.adDBTime, ADODB.DataTypeEnum.adDBTimeStamp
                Dim d As DateTime

                d = CType(Val, DateTime)
                Return "{^" & d.Year & "-" & d.Month & "-" & d.Day & "}"
            Case Else
                Return "'" & Val & "'"
        End Select
    End Function

    Private Function ConvParamValue(ByVal Val As String, ByVal Type As ADODB.DataTypeEnum) As Object
        ' Converts the cell text to the typed value the ADO parameter expects. A failed conversion
        ' throws into btnSearch_Click's Catch.
        Select Case Type
            Case ADODB.DataTypeEnum.adNumeric, ADODB.DataTypeEnum.adInteger
                ' Converted to Decimal, so a fractional value such as "2.5" keeps its fraction.
                Return CType(Val, Decimal)
            Case ADODB.DataTypeEnum.adDBDate, ADODB.DataTypeEnum.adDBTime, ADODB.DataTypeEnum.adDBTimeStamp
                Return CType(Val, Date)
            Case ADODB.DataTypeEnum.adBoolean
                ' Boolean cells hold "True" or "False" as written by cbbValue_Validated.
                Return CType(Val, Boolean)
            Case Else
                Return Val
        End Select
    End Function

    'Start search
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        ' Rows missing a value, condition or field are skipped, which includes the trailing blank
        ' row. Each remaining row adds " t.<field> <op> ?", so two rows give " t.A like ? and  t.B
        ' > ?".
        Dim Conditions As String = "", Cond As String, Query As String, i As Int16, lv As ListValue, cmd As ADODB.Command = New ADODB.Command

        ' A value that passed the check but does not convert, such as "1-1" for a number, is
        ' shown by the Catch below.
        Try
            For i = 0 To lvFields.Items.Count - 1
                If lvFields.Items(i).SubItems(2).Text = String.Empty OrElse _
                lvFields.Items(i).SubItems(1).Text = "Select" OrElse _
                lvFields.Items(i).SubItems(0).Text = "Select" Then Continue For

                ' GetCond turns the displayed condition name back into its SQL operator.
                Cond = GetCond(lvFields.Items(i).SubItems(1).Text)

                If Conditions <> String.Empty Then
                    Conditions &= " and "
                End If

                ' Tag is set here, because a row whose field cell no longer reads "Select" had a
                ' field committed through cbFields.
                lv = CType(lvFields.Items(i).Tag, ListValue)

                Select Case Cond
                    Case "="
                        Conditions &= " t." & lv.ShortName & " " & Cond & " ?"

                        ' Each "?" and its parameter are appended in the same iteration, so the
                        ' positional order of parameters always matches the order of placeholders in
                        ' Conditions.
                        cmd.Parameters.Append(cmd.CreateParameter(CType(lv.ShortName, String), lv.Type, ADODB.ParameterDirectionEnum.adParamInput, lv.Size, ConvParamValue(lvFields.Items(i).SubItems(2).Text, lv.Type)))
                    Case "like"
                        Conditions &= " t." & lv.ShortName & " " & Cond & " ?"

                        ' ConvParamValue gets the value with a trailing "%" and the leading one is
                        ' added here, so "abc" becomes "%abc%" for a contains match.
                        cmd.Parameters.Append(cmd.CreateParameter(CType(lv.ShortName, String), lv.Type, ADODB.ParameterDirectionEnum.adParamInput, lv.Size, "%" & ConvParamValue(lvFields.Items(i).SubItems(2).Text & "%", lv.Type)))
                    Case ">"
                        Conditions &= " t." & lv.ShortName & " " & Cond & " ?"

                        cmd.Parameters.Append(cmd.CreateParameter(CType(lv.ShortName, String), lv.Type, ADODB.ParameterDirectionEnum.adParamInput, lv.Size, ConvParamValue(lvFields.Items(i).SubItems(2).Text, lv.Type)))
                    Case "<"
                        Conditions &= " t." & lv.ShortName & " " & Cond & " ?"

                        cmd.Parameters.Append(cmd.CreateParameter(CType(lv.ShortName, String), lv.Type, ADODB.ParameterDirectionEnum.adParamInput, lv.Size, ConvParamValue(lvFields.Items(i).SubItems(2).Text, lv.Type)))
                End Select
            Next

            ' With no complete row, nothing is sent and Result is not raised.
            If Conditions = String.Empty Then Exit Sub

            ' SelectedValue is the chosen table's ShortName, aliased t and joined to folder on
            ' fld_id. Conditions already carries the "?" placeholders matching cmd.Parameters.
            Query = "select f.location,f.descript,f.fld_id,f.visible_id,f.status,f.usr_ste_nm,f.createdate,f.Src_usr_nm from folder f," & cbTables.SelectedValue & " t where f.fld_id=t.fld_id and " & Conditions & " GROUP BY f.fld_id"

            ' mvar_Par is typed Object, so FOrder is resolved at run time. The form passed to New must
            ' expose a writable FOrder, or the Catch below shows the member error and Result is not
            ' raised.
            'nastavi connection
            cmd.ActiveConnection = g_ManagerApplication.DB_Connection
            'nastavi sql vo forme 
            mvar_Par.FOrder = New FilterOrder(cmd, String.Empty, Query)

            'nastavenie priznaku "SHOW File Size" pre listview
            RaiseEvent Result(Me, cbFldSize.Checked)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "Search")
        End Try
    End Sub

    ''' <summary>
    ''' Maps a displayed condition name to its operator. Any other text, including "Select", falls
    ''' back to "=".
    ''' </summary>
    Public Function GetCond(ByVal Data As String) As String
        Select Case Data
            Case "Equal"
                Return "="
            Case "Contains"
                Return "like"
            Case "More"
                Return ">"
            Case "Less"
                Return "<"
            Case Else
                Return "="
        End Select
    End Function

    'Go back
    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        ' Returns from the result list to the criteria list, matching the state a table change
        ' sets.
        lvResult.Visible = False
        lvFields.Visible = True
        btnSearch.Visible = True
        btnOpen.Visible = False
        btnBack.Visible = False
    End Sub

    Private Sub cbCond_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbCond.SelectedIndexChanged
        Dim _val As ListValue = CType(cbCond.SelectedItem, ListValue)

        If _val Is Nothing Then Exit Sub

        lvSelFildItem.SubItems(Column).Text = _val.LongName
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        Dim Folder As Object = Nothing

        If lvResult.SelectedItems.Count > 0 Then

            Debug.Write(lvResult.SelectedItems(0).Tag)

            If Not g_ManagerApplication Is Nothing Then
                If Not Folder Is Nothing Then
                    Folder.Open()
                End If
            End If
        End If
    End Sub

    Private Sub SearchForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    End Sub

    Private Sub SearchForm_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
    End Sub

    Private Sub lvFields_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvFields.SelectedIndexChanged

    End Sub

    '-----------------------Validating values--------------------------
    Private Sub tbValue_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tbValue.Validating
        ' Checks the text against the row's field type. Only numeric and date types can fail, each
        ' with its own message.
        If Not tbValue.Visible Then Exit Sub
        Dim lst As ListValue = CType(lvSelFildItem.Tag, ListValue), lRes As Boolean = lvValidate(tbValue.Text, lst.Type)

        If Not lRes Then
            Select Case lst.Type
                Case ADODB.DataTypeEnum.adNumeric, ADODB.DataTypeEnum.adInteger
                    MsgBox("Wrong type the value must be Numeric", MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
                Case ADODB.DataTypeEnum.adDBDate, ADODB.DataTypeEnum.adDBTime, ADODB.DataTypeEnum.adDBTimeStamp
                    MsgBox("Wrong type the value must be Date", MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
            End Select
        End If

        ' Cancelling keeps focus in the text box, and ValValidating makes lvFields_MouseUp ignore
        ' clicks until the value passes.
        ValValidating = Not lRes
        e.Cancel = Not lRes
    End Sub

    Private Function lvValidate(ByVal Val As String, ByVal Type As ADODB.DataTypeEnum) As Boolean
        ' For numeric types every character must be a digit or punctuation, so "12.5" and "1,000"
        ' pass and "12a" fails. An empty string passes because the loop never runs. Date types use
        ' IsDate, and every other type passes.
        Try
            Select Case Type
                Case ADODB.DataTypeEnum.adNumeric, ADODB.DataTypeEnum.adInteger
                    Dim i As Int16

                    Dim res As Boolean = True

                    For i = 0 To Val.Length - 1
                        If Char.IsNumber(Val, i) Or Char.IsPunctuation(Val, i) Then
                            Continue For
                        Else
                            res = False
                        End If
                    Next

                    Return res
                Case ADODB.DataTypeEnum.adDBDate, ADODB.DataTypeEnum.adDBTime, ADODB.DataTypeEnum.adDBTimeStamp
                    Return IsDate(Val)
                Case Else
                    Return True
            End Select
        Catch ex As Exception
            Debug.Write("lvValidate " & ex.Message & vbCrLf)
        End Try

        ' Reached only when an exception escaped the checks, and such input counts as invalid.
        Return False
    End Function

    Private Sub lvResult_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvResult.SelectedIndexChanged

    End Sub

    Private Sub lvResult_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lvResult.DoubleClick
        ' A double-click goes through the same path as the Open button.
        btnOpen_Click(btnOpen, Nothing)
    End Sub

    Private Sub cbTables_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cbTables.SelectionChangeCommitted
        ' Removes the editors that MouseUp parented to lvFields. MouseUp sets their Parent again
        ' on each open, so they come back when needed.
        lvFields.Controls.Clear()
        lvFields.Items.Clear()

        'Create new line
        Dim lv As ListValue = CType(cbTables.SelectedItem, ListValue)
        ' The "None" entry has an empty ShortName, so choosing it leaves the list empty and loads
        ' no fields.
        If lv Is Nothing OrElse lv.ShortName = String.Empty Then Exit Sub

        ' The starting row shows "Select" for the field and condition and an empty value, which
        ' btnSearch_Click skips until it is filled.
        Dim lst As ListViewItem = lvFields.Items.Add("Select")
        lst.SubItems.Add("Select")
        lst.SubItems.Add("")

        ' FillFields reads cbTables.SelectedItem itself, so it must run after the selection is
        ' committed.
        FillFields()
    End Sub

    Private Sub cbbValue_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbbValue.SelectedIndexChanged
    End Sub

    Private Sub cbbValue_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles cbbValue.Validated
        If Not cbbValue.Visible Then Exit Sub
        ' Stores the displayed "True" or "False", which ConvParamValue later converts for
        ' adBoolean fields.
        lvSelFildItem.SubItems(Column).Text = cbbValue.Text

        cbbValue.Text = String.Empty
        cbbValue.Visible = False
    End Sub

    Private Sub cbbValue_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cbbValue.Validating
        If Not cbbValue.Visible Then Exit Sub
        ' The combo opens only for adBoolean fields, which lvValidate handles in Case Else, so
        ' this check passes and ValValidating is set back to False.
        Dim lst As ListValue = CType(lvSelFildItem.Tag, ListValue), lRes As Boolean = lvValidate(cbbValue.Text, lst.Type)

        If Not lRes Then
            Select Case lst.Type
                Case ADODB.DataTypeEnum.adNumeric, ADODB.DataTypeEnum.adInteger
                    MsgBox("Wrong type the value must be Numeric", MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
                Case ADODB.DataTypeEnum.adDBDate, ADODB.DataTypeEnum.adDBTime, ADODB.DataTypeEnum.adDBTimeStamp
                    MsgBox("Wrong type the value must be Date", MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
            End Select
        End If

        ValValidating = Not lRes

        e.Cancel = Not lRes
    End Sub
End Class
