' Groups the validators run on downloaded invoice details. Each one is supplied through a settable
' property and handed to the base group in the order of the Validators list.
Imports Prilelia.API.Common.Validation

Namespace Validation.Detail
    Public Class PLInvoiceDownloadedPostDetailsValidatorsGroup
        Inherits DTOValidatorGroup
        Public Property SetDownloadedUserItemTotalsNew As IDTOValidator
        Public Property SetDownloadedBaseCurrConvNew As IDTOValidator
        Public Property CalculateTotalsAndRetentionsNew As IDTOValidator
        Public Property AuthoriserValidator As IDTOValidator
        Public Property SettlementDiscountValueCalculateNew As IDTOValidator
        Public Property CalculateTotalsAndVATNew As IDTOValidator
        Public Property UserTotalsNew As IDTOValidator
        Public Property TotalLinesValidatorNew As IDTOValidator
        Protected Overrides ReadOnly Property Validators As System.Collections.Generic.List(Of API.Common.Validation.IDTOValidator)
            Get
                ' Rebuilt on each read. CalculateTotalsAndRetentionsNew and
                ' CalculateTotalsAndVATNew come first, then UserTotalsNew and
                ' TotalLinesValidatorNew, then authoriser, settlement discount and base currency
                ' conversion, with SetDownloadedUserItemTotalsNew last.
                Return New IDTOValidator() {CalculateTotalsAndRetentionsNew, CalculateTotalsAndVATNew, UserTotalsNew, TotalLinesValidatorNew, AuthoriserValidator, SettlementDiscountValueCalculateNew, SetDownloadedBaseCurrConvNew, SetDownloadedUserItemTotalsNew}.ToList()
            End Get
        End Property
    End Class
End Namespace
