Imports Prilelia.IxleVo.Finance.Types.PR

Namespace PR

    ''' <summary>
    ''' Base for the expenses and revenues browse: the expense codes and the revenue codes, each in
    ''' a list of its own, with code and description. GetData fills the two lists.
    ''' </summary>
    Public MustInherit Class ExpensesRevenuesBase

        Inherits MultipleBrowseBase(Of PRExpRevDTO)

        Protected ReadOnly Property ExpensesItemSource As New ItemSource(Of PRExpRevDTO)
        Protected ReadOnly Property RevenuesItemSource As New ItemSource(Of PRExpRevDTO)

        Protected Overrides Sub ConfigureBrowse()
            For Each source In {ExpensesItemSource, RevenuesItemSource}
                source.PropertiesToDisplay = New List(Of ColumnDetails) From {
                    ColumnFactoryT1.Create("Code", Function(x) x.Code),
                    ColumnFactoryT1.Create("Description", Function(x) x.Description)}
            Next
            ExpensesItemSource.Caption = "Expenses"
            RevenuesItemSource.Caption = "Revenues"
        End Sub

    End Class

End Namespace
