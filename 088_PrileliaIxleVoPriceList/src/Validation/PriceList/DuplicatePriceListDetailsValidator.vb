' Flags detail rows that repeat within the submitted DTO, without querying the database. Rows are
' grouped by a concatenated string key chosen by the list's mode. Each group holding more than one
' row adds one warning and makes the result false. Modes other than purchase and sales ledger add
' no messages and return true.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.PriceList
Imports Prilelia.IxleVo.Common.Types.Base

Namespace Validation.PriceList
    Public Class DuplicatePriceListDetailsValidator : Inherits SEDTOWarningValidatorBase(Of PriceListBaseDTO)

        Public Property PriceListDAO As IPriceListDAO

        Private _priceListDto As PriceListBaseDTO

        Protected Overloads Overrides Function InternalValidate(Byval objectToValidate as PriceListBaseDTO) as Boolean
            ' Better to validate on the DTO Items than get all data from SQL

            Dim Success As Boolean = True

            Select Case objectToValidate.Mode
                Case EnumPriceListMode.PurchaseLedger

                    ' The purchase key joins the row's product code, start date and end date. It
                    ' then adds the header Account, which is the same for every row, and the row's
                    ' parent list name. No separator is used, so different parts can run together
                    ' into one string. A Nothing Account becomes empty.
                    Dim DuplicateItems As IEnumerable(Of IGrouping(Of String, PriceListPOPDetailDTO)) = CType(objectToValidate, PriceListPOPDTO).PriceListDetailList _
                        .GroupBy(Function(d As PriceListPOPDetailDTO) (d.ProductServiceCode & d.StartDate & d.EndDate & If(objectToValidate.Account Is Nothing, String.Empty, objectToValidate.Account) & d.PriceListDTO.PriceList))

                    For Each duplicateItem As IGrouping(Of String, PriceListPOPDetailDTO) In DuplicateItems

                        ' Each duplicated key gives exactly one warning, however many rows share
                        ' it.
                        If duplicateItem.Count > 1
                            AddMessage("DuplicatePriceListDetailsValidator.DuplicateItems",
                                       duplicateItem.Key,
                                       objectToValidate.PriceList)
                            success = False
                        End If

                    Next

                Case EnumPriceListMode.SalesLedger
                        Dim sopDetailList as PriceListSOPDetailDTOList = CType(objectToValidate, PriceListSOPDTO).PriceListDetailList
                        ' The sales key is product code plus the row's own account, with a missing
                        ' account treated as empty. A row with no account and one with an empty
                        ' account are therefore duplicates.
                        Dim duplicateItems As IEnumerable(Of IGrouping(Of String, PriceListSOPDetailDTO)) = sopDetailList _
                            .GroupBy(Function(d As PriceListSOPDetailDTO) ((d.ProductServiceCode + (If(d.Account is Nothing , String.Empty, d.Account)))))

                        For Each duplicateItem As IGrouping(Of String, PriceListSOPDetailDTO) In duplicateItems

                            If duplicateItem.Count > 1
                                ' Reports the first row's code and account rather than the
                                ' concatenated key.
                                AddMessage("DuplicatePriceListDetailsValidator.DuplicateSOPItems",
                                       duplicateItem.First().ProductServiceCode, If(duplicateItem.First().Account Is Nothing, String.Empty, duplicateItem.First().Account),
                                       objectToValidate.PriceList)
                                success = False
                            End If

                        Next
            End Select
            Return Success
        End Function
    End Class
End Namespace
