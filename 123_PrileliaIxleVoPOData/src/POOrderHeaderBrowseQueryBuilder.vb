' Builds a header-only purchase order query. Its Build selects from poheadm without the detail
' join the base class adds, picks order number, supplier and status, applies the inherited
' selections plus supplier and status filters, and sorts by order number.
Imports Prilelia.API.Framework.Data
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Finance.Types.Enums
Imports Prilelia.API.Framework.QueryBuilder.Enums


Public Class POOrderHeaderBrowseQueryBuilder
    Inherits POOrderQueryBuilder

    Public Property Supplier As String
    Public Property Status As String

    Protected Overrides Sub Build()

        Me.SelectFromTable(Me.POHead)

        AddColumns()
        AddSelections()

        AddOrderBy()

    End Sub


    Protected Overrides Sub AddSelections()

        MyBase.AddSelections()
        SelectPO()
    End Sub

    Protected Overrides Sub AddColumns()

        Dim cols = New List(Of String)

        cols.Add(POHead & ".order_no")
        cols.Add(POHead & ".supplier")
        cols.Add(POHead & ".status")

        Me.SelectColumns(cols)

    End Sub

    ''' <summary>
    ''' Each filter is added only when its value has non-whitespace text, so with both empty only
    ''' the inherited conditions apply.
    ''' </summary>
    Protected Overridable Sub SelectPO()

        If Not String.IsNullOrWhiteSpace(Me.Supplier) Then
            Me.AddWhere(Me.POHead & ".supplier", Comparison.Equals, Me.Supplier)
        End If

        If Not String.IsNullOrWhiteSpace(Me.Status) Then
            Me.AddWhere(Me.POHead & ".status", Comparison.Equals, Me.Status)
        End If

    End Sub

End Class
