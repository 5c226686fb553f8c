' Defines browses over posting codes that show a code and description column and write the chosen
' code into the spreadsheet. SimpleNominalCodesBase sets up one list and makes it the only entry
' in Itemsources. SimpleNominalCodesToRange then writes each picked posting code into CurrentRange
' through SpreadsheetIOAPI. NominalAndShortCodesToRangeBase builds on the two-list
' NominalCodesBase. It allows a single pick and chooses the CopyResult overload by the row's DTO
' type.
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace GL


    Public MustInherit Class SimpleNominalCodesBase

        Inherits SimpleBrowseBase(Of PostingCodeDownloadDTO)

        Protected Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Protected Overrides Sub ConfigureBrowse()
            Dim Propertylist As New List(Of ColumnDetails)
            Dim proprs As New List(Of ColumnDetails)
            ' The columns name their properties as strings taken with NameOf from
            ' AccountCodeCommonDownloadDTO, not with lambdas as the other browses here do.
            Propertylist.Add(New ColumnDetails("Nominal Code", NameOf(AccountCodeCommonDownloadDTO.Code)))
            Propertylist.Add(New ColumnDetails("Description", NameOf(AccountCodeCommonDownloadDTO.Description)))
            ItemSource.PropertiesToDisplay = Propertylist
            ItemSource.Caption = "G /L Codes"
            ' Clearing first leaves ItemSource as the only list, even if ConfigureBrowse runs
            ' again.
            Itemsources.Clear()
            Itemsources.Add(ItemSource)
        End Sub

    End Class

    Public MustInherit Class SimpleNominalCodesToRange

        Inherits SimpleNominalCodesBase

        Protected Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        ''' <summary>
        ''' lineIndex picks the position within CurrentRange that receives this row's Code.
        ''' </summary>
        Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As PostingCodeDownloadDTO)
            SpreadsheetIOAPI.PutValue(lineIndex, CurrentRange, resultSet.Code)
        End Sub
    End Class

    Public MustInherit Class NominalAndShortCodesToRangeBase

        Inherits NominalCodesBase

        Sub New()
            ' Set in the constructor, so only one item can be picked across both lists.
            IsMultiSelectionAllowed = False

        End Sub
        Public Overrides Sub CopyResult(useIndex As Integer, resultSet As PostingCodeDownloadDTO)
            SpreadsheetIOAPI.PutValue(useIndex, CurrentRange, resultSet.Code)
        End Sub
        ''' <summary>
        ''' Runs for short code rows and writes ShortCode, so the cell gets whichever kind of code
        ''' was chosen.
        ''' </summary>
        Public Overrides Sub CopyResult(useIndex As Integer, resultSet As NLShortCodeDTO)
            SpreadsheetIOAPI.PutValue(useIndex, CurrentRange, resultSet.ShortCode)
        End Sub
    End Class


End Namespace
