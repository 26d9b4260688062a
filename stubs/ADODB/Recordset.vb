' Stand-in replacement of ADO and the Visual FoxPro ODBC driver over .dbf free tables:
' Recordset, Fields and Field. The rows are read when the recordset opens; a recordset of
' "select * from <one table>" (or a table name) writes each change straight to that table.
Namespace ADODB

    Public Class Recordset
        Private mColumns As New List(Of DbfColumn)
        Private mRows As New List(Of Object())
        Private mRecNos As New List(Of Integer)
        Private mTable As DbfTable            ' Nothing when not updatable
        Private mPos As Integer
        Private mAdding As Boolean
        Private mChanged As Boolean()
        Private mFields As New Fields

        ''' <summary>Source is a SELECT text, a table name (Options = adCmdTable) or a Command,
        ''' which brings its own connection.</summary>
        Public Sub Open(ByVal Source As Object, Optional ByVal ActiveConnection As Connection = Nothing, Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional ByVal Options As Integer = -1)
            ' CursorType and LockType are ignored, so whether rows can be changed depends only on
            ' the SQL text; in ADO the default lock type is read-only, and a change on such a
            ' recordset raises an error.
            If TypeOf Source Is Command Then
                DirectCast(Source, Command).Run(Me)
            ElseIf Options = CommandTypeEnum.adCmdTable Then
                SqlEngine.Run(ActiveConnection, "select * from " & CStr(Source), New List(Of Object), Me)
            Else
                SqlEngine.Run(ActiveConnection, CStr(Source), New List(Of Object), Me)
            End If
        End Sub

        Friend Sub Load(ByVal columns As List(Of DbfColumn), ByVal rows As List(Of Object()), ByVal recNos As List(Of Integer), ByVal table As DbfTable)
            mColumns = columns
            mRows = rows
            mRecNos = recNos
            mTable = table
            mPos = 0
            mAdding = False
            mChanged = Nothing
            mFields = New Fields
            For i As Integer = 0 To columns.Count - 1
                mFields.Add(New Field(Me, columns(i), i))
            Next
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                Return mFields
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Return mFields(Index)
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return mPos >= mRows.Count
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean
            Get
                Return mPos < 0 OrElse mRows.Count = 0
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                ' The number of rows read is always given, whereas ADO returns -1 when the cursor
                ' cannot report a count, as with the default forward-only cursor.
                Return mRows.Count
            End Get
        End Property

        Public Sub MoveNext()
            ' At EOF this does nothing, where ADO raises an error for MoveNext past the last
            ' record.
            If mPos < mRows.Count Then mPos += 1
            ' Here and in MoveFirst, field changes not yet saved by Update are dropped unwritten,
            ' whereas ADO saves an edited record when the cursor leaves it.
            mChanged = Nothing
        End Sub

        Public Sub MoveFirst()
            mPos = 0
            mChanged = Nothing
        End Sub

        ''' <summary>Starts a blank row and makes it the current one; Update writes it.</summary>
        Public Sub AddNew()
            Dim row(mColumns.Count - 1) As Object
            For i As Integer = 0 To row.Length - 1
                row(i) = mColumns(i).Normalize(Nothing)
            Next
            mRows.Add(row)
            mRecNos.Add(-1)
            mPos = mRows.Count - 1
            mAdding = True
            mChanged = Nothing
        End Sub

        ''' <summary>Appends the row started by AddNew, or rewrites the fields changed on the current row.</summary>
        Public Sub Update()
            If mAdding Then
                mRecNos(mPos) = Updatable.Append(mRows(mPos))
            ElseIf mChanged IsNot Nothing Then
                Updatable.Write(mRecNos(mPos), mRows(mPos), mChanged)
            End If
            mAdding = False
            mChanged = Nothing
        End Sub

        ''' <summary>Drops the row started by AddNew, unwritten; without one it does nothing.</summary>
        Public Sub CancelUpdate()
            If Not mAdding Then Return
            mRows.RemoveAt(mPos)
            mRecNos.RemoveAt(mPos)
            mAdding = False
            mChanged = Nothing
        End Sub

        ''' <summary>Every change is already written; this only saves a pending edit.</summary>
        Public Sub UpdateBatch()
            Update()
        End Sub

        ''' <summary>Marks the current row deleted in the table at once.</summary>
        Public Sub Delete()
            CurrentRow()
            Updatable.Delete(mRecNos(mPos))
        End Sub

        Public Sub Close()
            Load(New List(Of DbfColumn), New List(Of Object()), New List(Of Integer), Nothing)
        End Sub

        Private ReadOnly Property Updatable As DbfTable
            Get
                If mTable Is Nothing Then Throw New InvalidOperationException("The recordset is not updatable.")
                Return mTable
            End Get
        End Property

        Private Function CurrentRow() As Object()
            If mPos < 0 OrElse mPos >= mRows.Count Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
            Return mRows(mPos)
        End Function

        Friend Function GetValue(ByVal index As Integer) As Object
            Return CurrentRow()(index)
        End Function

        Friend Sub SetValue(ByVal index As Integer, ByVal value As Object)
            CurrentRow()(index) = mColumns(index).Normalize(value)
            If mChanged Is Nothing Then mChanged = New Boolean(mColumns.Count - 1) {}
            mChanged(index) = True
        End Sub
    End Class

    Public Class Fields
        Inherits NamedItems(Of Field)

        Friend Sub Add(ByVal f As Field)
            mItems.Add(f)
        End Sub

        Protected Overrides Function ItemName(ByVal Item As Field) As String
            Return Item.Name
        End Function
    End Class

    Public Class Field
        Private ReadOnly mRs As Recordset
        Private ReadOnly mColumn As DbfColumn
        Private ReadOnly mIndex As Integer

        Friend Sub New(ByVal rs As Recordset, ByVal column As DbfColumn, ByVal index As Integer)
            mRs = rs
            mColumn = column
            mIndex = index
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return mColumn.Name
            End Get
        End Property

        Public ReadOnly Property Type As DataTypeEnum
            Get
                Return mColumn.AdoType
            End Get
        End Property

        Public ReadOnly Property DefinedSize As Integer
            Get
                Return mColumn.Width
            End Get
        End Property

        Public ReadOnly Property Precision As Byte
            Get
                Return CByte(If(mColumn.Kind = "N"c, mColumn.Width, 0))
            End Get
        End Property

        Public ReadOnly Property NumericScale As Byte
            Get
                Return CByte(mColumn.Decimals)
            End Get
        End Property

        Public Property Value As Object
            Get
                Return mRs.GetValue(mIndex)
            End Get
            Set(ByVal v As Object)
                mRs.SetValue(mIndex, v)
            End Set
        End Property
    End Class

End Namespace
