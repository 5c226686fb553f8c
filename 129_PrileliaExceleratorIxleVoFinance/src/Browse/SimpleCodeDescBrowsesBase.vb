' Shared base for single-selection code/description browses. It sets up two columns over
' CECenacodeDTO and writes the chosen code into the current range, while subclasses add data
' loading and filtering.
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.IxleVo.Common.Types.Contact
Imports Prilelia.IxleVo.Common.Types.Finance
Imports Prilelia.IxleVo.Common.Types.Resources
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Browse
Public MustInherit Class SimpleCodeDescBrowsesBase
    Inherits SimpleBrowseBase(Of CECenacodeDTO)

    Protected Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub
    Protected Overrides Sub ConfigureBrowse()
        Dim columnDefinitions As New List(Of ColumnDetails)
        Dim columnFactory As New ColumnFactory(Of CECenacodeDTO)
        columnDefinitions.Add(columnFactory.Create("Code", Function(x) x.Code))
        columnDefinitions.Add(columnFactory.Create("Description", Function(x) x.Description))
        ItemSource.PropertiesToDisplay = columnDefinitions

        ' With single selection, exactly one code goes into the cell, which matches CopyResults
        ' writing a single value.
        IsMultiSelectionAllowed = False ' turn off multilines
    End Sub
    ''' <summary>
    ''' Only Code is copied; Description is shown in the grid but never written to the sheet.
    ''' </summary>
    Protected Overrides Sub CopyResults(ByVal useIndex As Integer, ByVal resultSet As CECenacodeDTO)
        SpreadsheetIOAPI.PutValue(useIndex, CurrentRange, resultSet.Code)
    End Sub
End Class 'SimpleCodeDescBrowsesBase
End Namespace
