' Adds the key filters for MasterCodeDAO's list reads: either a set of exact codes or an inclusive
' code range, plus the key length used when binding a single code.
Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.API.Framework.QueryBuilder.Enums

Namespace Data
Public MustInherit Class MasterDataExtQueryBuilderBase
    Inherits MasterDataQueryBuilderBase

    Public MustOverride ReadOnly Property KeyColumnLength As Integer

    Public Property CodeList As List(Of String)
    Public Property FromCode As String
    Public Property ToCode As String
    Public Sub New()
        MyBase.New()

    End Sub
    Public Sub New(ByVal fullTableNameFunc As Func(Of String, String))
        MyBase.New(fullTableNameFunc)

    End Sub

    Protected Overrides Sub AddWhereConditions()
        Dim waitingClause As WhereClause = Nothing
        ' A non-null CodeList takes priority over the range even when it is empty, and an empty
        ' list adds no filter. Codes after the first are ORed onto the first clause, so A, B, C
        ' matches a key of A, B or C.
        If Not CodeList Is Nothing Then
            For Each c As String In CodeList
                Dim codeClause = New WhereClause(KeyColumnWithTable, Comparison.Equals, c)
                If waitingClause Is Nothing Then
                    Me.AddWhere(codeClause)
                    waitingClause = codeClause
                Else
                    waitingClause.AddClause(LogicOperator.Or, c)
                End If
            Next
        Else
            ' Each bound is inclusive and skipped when blank; FromCode 100 with ToCode blank
            ' selects keys of 100 and above.
            If Not String.IsNullOrWhiteSpace(FromCode) Then
                Dim fromClause = New WhereClause(KeyColumnWithTable, Comparison.GreaterOrEquals, FromCode)
                Me.AddWhere(fromClause)
            End If
            If Not String.IsNullOrWhiteSpace(ToCode) Then
                Dim toClause = New WhereClause(KeyColumnWithTable, Comparison.LessOrEquals, ToCode)
                Me.AddWhere(toClause)
            End If

        End If

    End Sub

End Class
End Namespace
