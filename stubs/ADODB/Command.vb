' Stand-in replacement of ADO and the Visual FoxPro ODBC driver over .dbf free tables:
' Command with its positional ? parameters.
Namespace ADODB

    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String = ""
        Public ReadOnly Property Parameters As New Parameters

        Public Function CreateParameter(ByVal Name As String, ByVal Type As DataTypeEnum, ByVal Direction As ParameterDirectionEnum, Optional ByVal Size As Integer = 0, Optional ByVal Value As Object = Nothing) As Parameter
            Return New Parameter With {.Name = Name, .Type = Type, .Direction = Direction, .Size = Size, .Value = Value}
        End Function

        ''' <summary>Runs CommandText with the parameters bound to the ? markers in order.</summary>
        Public Function Execute() As Recordset
            Return Run(Nothing)
        End Function

        Friend Function Run(ByVal into As Recordset) As Recordset
            If ActiveConnection Is Nothing Then Throw New InvalidOperationException("The command has no active connection.")
            Dim values As New List(Of Object)
            For i As Integer = 0 To Parameters.Count - 1
                ' Only each parameter's Value is passed on, by position. Name, Type, Direction and
                ' Size are ignored, so unlike ADO an output parameter gets nothing back after
                ' Execute.
                values.Add(Parameters(i).Value)
            Next
            Return SqlEngine.Run(ActiveConnection, CommandText, values, into)
        End Function
    End Class

    Public Class CommandClass
        Inherits Command
    End Class

    Public Class Parameter
        Public Property Name As String
        Public Property Type As DataTypeEnum
        Public Property Direction As ParameterDirectionEnum
        Public Property Size As Integer
        ''' <summary>Missing.Value, Nothing and DBNull all stand for a blank value.</summary>
        Public Property Value As Object
    End Class

    Public Class Parameters
        Inherits NamedItems(Of Parameter)

        Public Sub Append(ByVal Item As Parameter)
            mItems.Add(Item)
        End Sub

        Protected Overrides Function ItemName(ByVal Item As Parameter) As String
            Return Item.Name
        End Function
    End Class

    ''' <summary>
    ''' A collection read by name (any letter case) or by ordinal, as Parameters and Fields are.
    ''' </summary>
    Public MustInherit Class NamedItems(Of T)
        Implements IEnumerable

        Protected ReadOnly mItems As New List(Of T)

        Protected MustOverride Function ItemName(ByVal Item As T) As String

        Public ReadOnly Property Count As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As T
            Get
                If TypeOf Index Is String Then
                    For Each i As T In mItems
                        If String.Equals(ItemName(i), CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return i
                    Next
                    Throw New ArgumentException("Item cannot be found in the collection corresponding to the requested name or ordinal.")
                End If
                ' An ordinal out of range throws the List's ArgumentOutOfRangeException here, not
                ' the name-or-ordinal error that ADO raises for both cases.
                Return mItems(CInt(Index))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.GetEnumerator()
        End Function
    End Class

End Namespace
