' Defines two abstract browses over JobCostingDTO rows, one listing job codes and one listing
' expense codes with their kind. Each builds a column list in ConfigureBrowse, turns on
' multi-selection, and attaches the columns and a caption to the inherited ItemSource. The
' constructors only pass the browse parameters on to SimpleBrowseBase.
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.IxleVo.Finance.Types

Namespace JC


    Public MustInherit Class JobCodeBase

        Inherits SimpleBrowseBase(Of JobCostingDTO)

        Protected Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Protected Overrides Sub ConfigureBrowse()

            Dim propList As New List(Of ColumnDetails)
            ' Each column pairs a heading with a lambda that reads one property from a row.
            propList.Add(ColumnFactory.Create("Job Code", Function(x As JobCostingDTO) x.JobCode))

            ItemSource.PropertiesToDisplay = propList

            IsMultiSelectionAllowed = True
            ItemSource.Caption = "Job Codes"
            ItemSource.PropertiesToDisplay = propList
        End Sub
    End Class

    Public MustInherit Class JobExpenseCode

        Inherits SimpleBrowseBase(Of JobCostingDTO)

        Protected Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Protected Overrides Sub ConfigureBrowse()

            Dim propList As New List(Of ColumnDetails)
            ' Columns appear in the order added: expense code first, then kind.
            propList.Add(ColumnFactory.Create("Expense Code", Function(x As JobCostingDTO) x.ExpenseCode))
            propList.Add(ColumnFactory.Create("Kind", Function(x As JobCostingDTO) x.Kind))

            ItemSource.PropertiesToDisplay = propList

            IsMultiSelectionAllowed = True
            ItemSource.Caption = "Expense Codes"
            ItemSource.PropertiesToDisplay = propList
        End Sub

    End Class


End Namespace
