Imports System.Collections.Generic

Namespace QueryBuilder
''' <summary>
''' A condition on one field: the first comparison and value, followed by SubClauses that each add a
''' logic operator, comparison and value against the same FieldName.
''' </summary>
Public Class WhereClause
    ' Where Clauses contain a field name, a compare operator and a value
    Public Property FieldName As String
    Public Property ComparisonOperator As Prilelia.API.Framework.QueryBuilder.Enums.Comparison
    Public Property Value As Object

    ''' <summary>
    ''' Both constructors create this list, so AddClause can always append to it.
    ''' </summary>
    Friend SubClauses As List(Of Prilelia.API.Framework.QueryBuilder.WhereClause.SubClause)

    Friend Structure SubClause
        ' Where SubClauses together with the field name and first compare operator
        ' also contain a logic operator (and/or).
        Public LogicOperator As Prilelia.API.Framework.QueryBuilder.Enums.LogicOperator
        Public ComparisonOperator As Prilelia.API.Framework.QueryBuilder.Enums.Comparison
        Public Value As Object

        Public Sub New(ByVal logic As Prilelia.API.Framework.QueryBuilder.Enums.LogicOperator, ByVal compareOperator As Prilelia.API.Framework.QueryBuilder.Enums.Comparison, ByVal compareValue As Object)
            LogicOperator = logic
            ComparisonOperator = compareOperator
            Value = compareValue
        End Sub
    End Structure

    Public Sub New(ByVal field As String, ByVal firstCompareOperator As Prilelia.API.Framework.QueryBuilder.Enums.Comparison, ByVal firstCompareValue As Object)

        InitialiseObject(field, firstCompareOperator, firstCompareValue)

    End Sub

    Private Sub InitialiseObject(ByVal field As String, ByVal firstCompareOperator As Prilelia.API.Framework.QueryBuilder.Enums.Comparison, ByVal firstCompareValue As Object)

        _FieldName = field
        _ComparisonOperator = firstCompareOperator
        _Value = firstCompareValue

        SubClauses = New List(Of SubClause)

    End Sub

    ''' <summary>
    ''' Throws when listValues is Nothing or empty.
    ''' </summary>
    Public Sub New(ByVal field As String, ByVal firstCompareOperator As Prilelia.API.Framework.QueryBuilder.Enums.Comparison, ByVal listValues As List(Of String))

        ' Check if listValues has values, otherwise throw exception
        If listValues Is Nothing OrElse listValues.Count = 0 Then Throw New Exception("Empty list give in WhereClause")

        ' Check if firstComparOperator is different from In - if it is construct initial object and add other values with "OR" logic operator
        If firstCompareOperator <> Enums.Comparison.In Then
            ' For example ("Status", Equals, {"A", "B", "C"}) gives Status Equals "A", then Or
            ' Equals "B" and Or Equals "C"; the values after the first are always added with Or
            ' and Equals.
            InitialiseObject(field, firstCompareOperator, listValues(0))
            For i As Integer = 1 To listValues.Count - 1
                AddClause(Enums.LogicOperator.Or, listValues(i))
            Next
        Else
            ' With In the whole list is kept as the single Value and no sub clauses are added.
            InitialiseObject(field, firstCompareOperator, listValues)
        End If

    End Sub


    Public Sub AddClause(ByVal logic As Prilelia.API.Framework.QueryBuilder.Enums.LogicOperator, ByVal compareOperator As Prilelia.API.Framework.QueryBuilder.Enums.Comparison, ByVal compareValue As Object)

        Dim sc As New SubClause(logic, compareOperator, compareValue)
        SubClauses.Add(sc)

    End Sub

    ''' <summary>
    ''' Shortcut that always compares with Equals.
    ''' </summary>
    Public Sub AddClause(ByVal logic As Prilelia.API.Framework.QueryBuilder.Enums.LogicOperator, ByVal compareValue As Object)

        AddClause(logic, Enums.Comparison.Equals, compareValue)

    End Sub

End Class
End Namespace
