' Offers price lists for selection and writes the chosen price list code into the current
' spreadsheet range. ConfigureBrowse builds column definitions, turns on multi-selection and sets
' the caption. GetData fetches the rows through FinanceBrowseAPI, and CopyResults writes each
' chosen record back at its line index.
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.Data
Imports System
Imports System.Collections.Generic

Namespace Browse
    Public Class SOPPriceListBrowse
        Inherits SimpleBrowseBase(Of PriceListDTO)

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Public Property FinanceBrowseAPI As Prilelia.IxleVo.Finance.Types.Customer.ICustomerBrowseApi

        Protected Overrides Sub ConfigureBrowse()
            Dim columns As New List(Of ColumnDetails)

            ' Each Create call pairs a heading with the PriceListDTO member it reads: Code comes
            ' from PriceList, then Description, then CurrencyCode.
            Dim factory As New ColumnFactory(Of PriceListDTO)
            columns.Add(factory.Create("Code", Function(x) x.PriceList))
            columns.Add(factory.Create("Description", Function(x) x.Description))
            columns.Add(factory.Create("Currency", Function(x) x.CurrencyCode))

            ' Multi-selection lets the user pick several price lists in one browse.
            IsMultiSelectionAllowed = True
            ItemSource.Caption = "Price List Browse"

        End Sub

        Protected Overrides Function GetData() As IList(Of PriceListDTO)
            Return FinanceBrowseAPI.GetPriceLists
        End Function

        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of PriceListDTO)) As System.Collections.IList
            Return Nothing
        End Function

        Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As PriceListDTO)
            ' The target is CurrentRange, not a CustomerDTO member selector. Only the PriceList
            ' code is written; the description and currency are not.
            SpreadsheetIOAPI.PutValue(lineIndex, CurrentRange, resultSet.PriceList)
        End Sub

    End Class
End Namespace
