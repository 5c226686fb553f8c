' Requires every product with a dated price row (start or end date set) to also have an undated
' row on the same list. Dated rows are collected by trimmed product code and undated rows by
' trimmed Key. A warning is then raised for each dated code with no undated match. While each
' message is added, the list's SourceID is swapped to the offending row's SourceID, and it is
' restored afterwards.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.PriceList
Imports Prilelia.IxleVo.Common.Types.Base
Imports Prilelia.DTO.Base

Namespace Validation.PriceList
    Public Class MustHaveNoDatesPrice : Inherits SEDTOWarningValidatorBase(Of PriceListBaseDTO)

        Protected Overloads Overrides Function InternalValidate(Byval plBaseDTO as PriceListBaseDTO) as Boolean
            Dim ProductsWithPrice as New Dictionary(Of String, object)
            Dim ProductsWithoutPrice as New Dictionary(Of String, object)
            Dim IsValidated as Boolean

            For Each Product as PriceListDetailDTO in CType(plBaseDTO,BusinessDTO).Children
                If Product.StartDate IsNot Nothing OrElse Product.EndDate IsNot Nothing Then
                    ' Only the first dated row per code is kept, so the message carries that row's
                    ' SourceID.
                    If Not ProductsWithPrice.ContainsKey(Product.ProductServiceCode.TrimEnd) Then
                        ProductsWithPrice.Add(Product.ProductServiceCode.TrimEnd, CType(Product,BusinessDTO).SourceID)
                    End If
                Else
                   ' Undated rows are keyed by Key, not ProductServiceCode, so a match needs Key
                   ' to trim to the same text. Dictionary.Add throws on a repeated Key.
                   ProductsWithoutPrice.Add(Product.Key.TrimEnd, CType(Product, BusinessDTO).SourceID)
                End If
            Next

            IsValidated = True
            Dim ActualSourceID = CType(plBaseDTO,BusinessDTO).SourceID
            For Each Product As KeyValuePair(Of String, object) in ProductsWithPrice 
                If Not ProductsWithoutPrice.ContainsKey(Product.Key)
                    ' The message is added while the list holds the offending row's SourceID.
                    CType(plBaseDTO,BusinessDTO).SourceID = Product.Value
                    AddMessage ("NoProductWithoutDate", Product.Key)
                    IsValidated = False
                End If
            Next

            ' Restores the list's own SourceID after every message, whether or not any were added.
            CType(plBaseDTO,BusinessDTO).SourceID = ActualSourceID
            Return IsValidated

        End Function

    End Class
End Namespace
