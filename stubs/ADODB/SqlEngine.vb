' Stand-in replacement of ADO and the Visual FoxPro ODBC driver over .dbf free tables:
' the small SQL dialect the callers send.
'   SELECT * | col, ... FROM t [alias] [, t2 alias] [WHERE cond] [GROUP BY col]
'   DELETE FROM t WHERE cond
'   UPDATE t SET col = expr [, ...] WHERE cond          (expr: col, '...', [...], CHR(n), ?, joined by +)
'   CREATE DBF '<path>' (name C(n) | D | L | M | N(p, s) | T | I, ...)
' cond: test AND test ...; test: a = >= <= > < b | a LIKE b | a IN (b, ...); a, b: col, alias.col,
' upper(...), ?, '...', [...], number. Strings compare case-sensitively without trailing blanks.
Imports System.Text.RegularExpressions

Namespace ADODB

    Friend Class SqlEngine
        Private ReadOnly mTokens As New List(Of String)
        Private ReadOnly mParamAt As New Dictionary(Of Integer, Integer)   ' token index -> parameter number
        Private mPos As Integer
        Private ReadOnly mParams As List(Of Object)
        Private ReadOnly mTables As New List(Of DbfTable)
        Private ReadOnly mAliases As New List(Of String)

        ''' <summary>Runs one statement. A SELECT fills into (or a new Recordset) and returns it;
        ''' other statements return Nothing.</summary>
        Public Shared Function Run(ByVal cn As Connection, ByVal sql As String, ByVal params As List(Of Object), Optional ByVal into As Recordset = Nothing) As Recordset
            If cn Is Nothing Then Throw New InvalidOperationException("No connection.")
            Dim e As New SqlEngine(sql, params)
            Select Case e.Peek()
                Case "SELECT" : Return e.RunSelect(cn, If(into, New Recordset))
                Case "DELETE" : e.RunDelete(cn)
                Case "UPDATE" : e.RunUpdate(cn)
                Case "CREATE" : e.RunCreate()
                Case Else : Throw New NotSupportedException("Statement not understood: " & sql)
            End Select
            Return Nothing
        End Function

        Private Sub New(ByVal sql As String, ByVal params As List(Of Object))
            mParams = params
            Dim i As Integer = 0
            While i < sql.Length
                Dim ch As Char = sql(i)
                Dim start As Integer = i
                If Char.IsWhiteSpace(ch) Then
                    i += 1
                    Continue While
                ElseIf ch = "'"c OrElse ch = "["c Then          ' a literal keeps its opening quote
                    Dim close As Integer = sql.IndexOf(If(ch = "'"c, "'"c, "]"c), i + 1)
                    If close < 0 Then Throw New FormatException("Unclosed string in: " & sql)
                    i = close + 1
                    mTokens.Add("'" & sql.Substring(start + 1, close - start - 1))
                    Continue While
                ElseIf Char.IsLetterOrDigit(ch) OrElse ch = "_"c Then
                    While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "."c)
                        i += 1
                    End While
                ElseIf i + 1 < sql.Length AndAlso {">=", "<="}.Contains(sql.Substring(i, 2)) Then
                    i += 2
                Else
                    If ch = "?"c Then mParamAt(mTokens.Count) = mParamAt.Count
                    i += 1
                End If
                mTokens.Add(sql.Substring(start, i - start))
            End While
        End Sub

        '--- statements ---------------------------------------------------------------------------

        Private Function RunSelect(ByVal cn As Connection, ByVal rs As Recordset) As Recordset
            ' FROM is read first so that column names can be looked up while parsing.
            Dim from As Integer = mTokens.FindIndex(Function(t) t.ToUpperInvariant() = "FROM")
            mPos = from + 1
            Do
                AddTable(cn, Take())
                If Peek() <> "," AndAlso Peek() <> "" AndAlso Peek() <> "WHERE" AndAlso Peek() <> "GROUP" Then mAliases(mAliases.Count - 1) = Take()
            Loop While Accept(",")
            Dim clauses As Integer = mPos

            mPos = 1
            Dim outCols As New List(Of Integer())         ' {table, column}
            If Accept("*") Then
                For t As Integer = 0 To mTables.Count - 1
                    For c As Integer = 0 To mTables(t).Columns.Count - 1
                        outCols.Add({t, c})
                    Next
                Next
            Else
                Do
                    outCols.Add(FindColumn(Take()))
                Loop While Accept(",")
            End If

            mPos = clauses
            Dim where As List(Of Object()) = Nothing
            Dim groupBy As Integer() = Nothing
            If Accept("WHERE") Then where = ParseCondition()
            If Accept("GROUP") Then
                Expect("BY")
                groupBy = FindColumn(Take())
            End If
            ' Any further clause, such as ORDER BY or HAVING, stops here with a FormatException,
            ' so rows always come back in table order.
            If Peek() <> "" Then Throw New FormatException("Unexpected '" & Peek() & "'.")

            Dim columns As New List(Of DbfColumn)
            For Each oc As Integer() In outCols
                columns.Add(mTables(oc(0)).Columns(oc(1)))
            Next
            Dim rows As New List(Of Object()), recNos As New List(Of Integer), seen As New HashSet(Of String)
            For Each match As DbfRow() In Matches(where)
                If groupBy IsNot Nothing AndAlso Not seen.Add(Text(match(groupBy(0)).Values(groupBy(1)))) Then Continue For
                Dim row(outCols.Count - 1) As Object
                For i As Integer = 0 To outCols.Count - 1
                    row(i) = match(outCols(i)(0)).Values(outCols(i)(1))
                Next
                rows.Add(row)
                recNos.Add(match(0).RecNo)
            Next
            Dim updatable As Boolean = mTables.Count = 1 AndAlso mTokens(1) = "*"
            rs.Load(columns, rows, recNos, If(updatable, mTables(0), Nothing))
            Return rs
        End Function

        Private Sub RunDelete(ByVal cn As Connection)
            Expect("DELETE") : Expect("FROM")
            AddTable(cn, Take())
            Dim where As List(Of Object()) = If(Accept("WHERE"), ParseCondition(), Nothing)
            For Each match As DbfRow() In Matches(where)
                mTables(0).Delete(match(0).RecNo)
            Next
        End Sub

        Private Sub RunUpdate(ByVal cn As Connection)
            Expect("UPDATE")
            AddTable(cn, Take())
            Expect("SET")
            Dim sets As New List(Of Object)                ' column index, expression, ...
            Do
                sets.Add(FindColumn(Take())(1))
                Expect("=")
                sets.Add(ParseExpression())
            Loop While Accept(",")
            Dim where As List(Of Object()) = If(Accept("WHERE"), ParseCondition(), Nothing)
            Dim table As DbfTable = mTables(0)
            For Each match As DbfRow() In Matches(where)
                Dim changed(table.Columns.Count - 1) As Boolean
                Dim values As Object() = CType(match(0).Values.Clone(), Object())
                For s As Integer = 0 To sets.Count - 1 Step 2
                    values(CInt(sets(s))) = Eval(sets(s + 1), match)
                    changed(CInt(sets(s))) = True
                Next
                table.Write(match(0).RecNo, values, changed)
            Next
        End Sub

        Private Sub RunCreate()
            Expect("CREATE") : Expect("DBF")
            Dim dbfPath As String = Connection.FixPath(Literal(Take()))
            Dim cols As New List(Of DbfColumn)
            Expect("(")
            Do
                Dim c As New DbfColumn With {.Name = Take(), .Kind = Take().ToUpperInvariant()(0)}
                Select Case c.Kind
                    Case "D"c, "T"c : c.Width = 8
                    Case "L"c : c.Width = 1
                    Case "M"c, "I"c : c.Width = 4
                End Select
                If Accept("(") Then
                    c.Width = CInt(Take())
                    If Accept(",") Then c.Decimals = CInt(Take())
                    Expect(")")
                End If
                cols.Add(c)
            Loop While Accept(",")
            Expect(")")
            DbfTable.Create(dbfPath, cols)
        End Sub

        '--- parsing ------------------------------------------------------------------------------

        Private Function Peek() As String
            Return If(mPos < mTokens.Count, mTokens(mPos).ToUpperInvariant(), "")
        End Function

        Private Function Take() As String
            If mPos >= mTokens.Count Then Throw New FormatException("Unexpected end of statement.")
            mPos += 1
            Return mTokens(mPos - 1)
        End Function

        Private Function Accept(ByVal word As String) As Boolean
            If Peek() <> word Then Return False
            mPos += 1
            Return True
        End Function

        Private Sub Expect(ByVal word As String)
            If Not Accept(word) Then Throw New FormatException("Expected " & word & " but found '" & Peek() & "'.")
        End Sub

        Private Shared Function Literal(ByVal token As String) As String
            If Not token.StartsWith("'") Then Throw New FormatException("Expected a string but found " & token)
            Return token.Substring(1)
        End Function

        Private Sub AddTable(ByVal cn As Connection, ByVal name As String)
            mTables.Add(New DbfTable(cn.TablePath(name)))
            mAliases.Add(name)
        End Sub

        ''' <summary>{table, column} of "col" or "alias.col".</summary>
        Private Function FindColumn(ByVal name As String) As Integer()
            Dim dot As Integer = name.IndexOf("."c)
            For t As Integer = 0 To mTables.Count - 1
                If dot >= 0 AndAlso Not String.Equals(mAliases(t), name.Substring(0, dot), StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim c As Integer = mTables(t).ColumnIndex(name.Substring(dot + 1))
                If c >= 0 Then Return {t, c}
            Next
            Throw New FormatException("Column '" & name & "' is not found.")
        End Function

        ''' <summary>A list of {left, operator, right}; for IN, right is a List of expressions.</summary>
        Private Function ParseCondition() As List(Of Object())
            Dim tests As New List(Of Object())
            Do
                Dim left As Object = ParseExpression()
                Dim op As String = Take().ToUpperInvariant()
                If op = "IN" Then
                    Dim items As New List(Of Object)
                    Expect("(")
                    Do
                        items.Add(ParseExpression())
                    Loop While Accept(",")
                    Expect(")")
                    tests.Add({left, op, items})
                Else
                    tests.Add({left, op, ParseExpression()})
                End If
            Loop While Accept("AND")
            Return tests
        End Function

        ''' <summary>Expressions are: {"col", table, column}, {"val", value}, {"par", number},
        ''' {"upper", expr}, {"chr", expr}, {"+", expr, expr}.</summary>
        Private Function ParseExpression() As Object
            Dim e As Object = ParseTerm()
            While Accept("+")
                e = New Object() {"+", e, ParseTerm()}
            End While
            Return e
        End Function

        Private Function ParseTerm() As Object
            Dim at As Integer = mPos
            Dim token As String = Take()
            If token = "?" Then Return New Object() {"par", mParamAt(at)}
            If token.StartsWith("'") Then Return New Object() {"val", token.Substring(1)}
            ' A leading minus is not part of a number here. In "-5" the '-' is a token of its own
            ' and is looked up as a column, which throws, while FoxPro SQL accepts negative
            ' literals.
            If Char.IsDigit(token(0)) Then Return New Object() {"val", Decimal.Parse(token, Globalization.CultureInfo.InvariantCulture)}
            Dim fn As String = token.ToUpperInvariant()
            If (fn = "UPPER" OrElse fn = "CHR") AndAlso Accept("(") Then
                Dim inner As Object = ParseExpression()
                Expect(")")
                Return New Object() {fn.ToLowerInvariant(), inner}
            End If
            Dim tc As Integer() = FindColumn(token)
            Return New Object() {"col", tc(0), tc(1)}
        End Function

        '--- evaluation ---------------------------------------------------------------------------

        ''' <summary>Every combination of rows of the tables (one row each) that passes the condition.</summary>
        Private Iterator Function Matches(ByVal where As List(Of Object())) As IEnumerable(Of DbfRow())
            Dim all As New List(Of List(Of DbfRow))
            For Each t As DbfTable In mTables
                all.Add(t.ReadRows())
            Next
            Dim current(mTables.Count - 1) As DbfRow
            Dim index(mTables.Count - 1) As Integer
            If all.Exists(Function(l) l.Count = 0) Then Return
            Do
                For t As Integer = 0 To current.Length - 1
                    current(t) = all(t)(index(t))
                Next
                If where Is Nothing OrElse where.TrueForAll(Function(test) Passes(test, current)) Then
                    Yield CType(current.Clone(), DbfRow())
                End If
                ' next combination, last table fastest
                Dim k As Integer = current.Length - 1
                While k >= 0
                    index(k) += 1
                    If index(k) < all(k).Count Then Exit While
                    index(k) = 0
                    k -= 1
                End While
                If k < 0 Then Return
            Loop
        End Function

        Private Function Passes(ByVal test As Object(), ByVal row As DbfRow()) As Boolean
            Dim left As Object = Eval(test(0), row)
            Select Case CStr(test(1))
                Case "IN"
                    For Each item As Object In CType(test(2), List(Of Object))
                        If Compare(left, Eval(item, row)) = 0 Then Return True
                    Next
                    Return False
                Case "LIKE"
                    Dim pattern As New Text.StringBuilder("^")
                    For Each ch As Char In Text(Eval(test(2), row))
                        pattern.Append(If(ch = "%"c, ".*", If(ch = "_"c, ".", Regex.Escape(ch.ToString()))))
                    Next
                    Return Regex.IsMatch(Text(left), pattern.Append("$").ToString(), RegexOptions.Singleline)
            End Select
            Dim c As Integer = Compare(left, Eval(test(2), row))
            Select Case CStr(test(1))
                Case "=" : Return c = 0
                Case ">=" : Return c >= 0
                Case "<=" : Return c <= 0
                Case ">" : Return c > 0
                Case "<" : Return c < 0
            End Select
            Throw New FormatException("Operator not understood: " & CStr(test(1)))
        End Function

        Private Function Eval(ByVal expr As Object, ByVal row As DbfRow()) As Object
            Dim e As Object() = CType(expr, Object())
            Select Case CStr(e(0))
                Case "col" : Return row(CInt(e(1))).Values(CInt(e(2)))
                Case "val" : Return e(1)
                Case "par"
                    Dim v As Object = mParams(CInt(e(1)))
                    Return If(v Is Nothing OrElse TypeOf v Is Reflection.Missing, DBNull.Value, v)
                ' The value passes through Text, so its trailing blanks are cut, while FoxPro's
                ' UPPER returns the string at its full length.
                Case "upper" : Return Text(Eval(e(1), row)).ToUpperInvariant()
                ' ChrW takes the number as a Unicode code point, while FoxPro's CHR takes it as a
                ' code in the current ANSI code page, so codes above 127 can give a different
                ' character.
                Case "chr" : Return ChrW(CInt(Eval(e(1), row))).ToString()
                ' The "+" operator always joins both sides as untrimmed text, so two numbers are
                ' concatenated here, whereas FoxPro adds them.
                Case Else : Return Text(Eval(e(1), row), False) & Text(Eval(e(2), row), False)
            End Select
        End Function

        ''' <summary>A value as text, without its trailing blanks when trim is True.</summary>
        Private Shared Function Text(ByVal v As Object, Optional ByVal trim As Boolean = True) As String
            Dim s As String = If(TypeOf v Is DBNull, "", CStr(v))
            Return If(trim, s.TrimEnd(" "c), s)
        End Function

        ''' <summary>Dates with dates, Booleans with Booleans, numbers with numbers, anything else as
        ''' text. A blank value (DBNull) is the empty date, False, 0 or "".</summary>
        Private Shared Function Compare(ByVal a As Object, ByVal b As Object) As Integer
            ' Unlike SQL, where a comparison with NULL is never true and so never passes a WHERE,
            ' DBNull here matches a blank value on the other side. For example, DBNull against the
            ' number 0 takes the numeric branch as 0 against 0, gives 0, and "=" passes.
            If TypeOf a Is Date OrElse TypeOf b Is Date Then
                Return Date.Compare(If(TypeOf a Is DBNull, Date.MinValue, CDate(a)), If(TypeOf b Is DBNull, Date.MinValue, CDate(b)))
            ElseIf TypeOf a Is Boolean OrElse TypeOf b Is Boolean Then
                Return CBool(If(TypeOf a Is DBNull, False, a)).CompareTo(CBool(If(TypeOf b Is DBNull, False, b)))
            ElseIf IsNumber(a) AndAlso IsNumber(b) Then
                Return CDec(If(TypeOf a Is DBNull, 0, a)).CompareTo(CDec(If(TypeOf b Is DBNull, 0, b)))
            End If
            Return String.CompareOrdinal(Text(a), Text(b))
        End Function

        Private Shared Function IsNumber(ByVal v As Object) As Boolean
            Return TypeOf v Is DBNull OrElse TypeOf v Is Decimal OrElse TypeOf v Is Integer OrElse TypeOf v Is Double OrElse
                   TypeOf v Is Short OrElse TypeOf v Is Long OrElse TypeOf v Is Single OrElse TypeOf v Is Byte
        End Function
    End Class

End Namespace
