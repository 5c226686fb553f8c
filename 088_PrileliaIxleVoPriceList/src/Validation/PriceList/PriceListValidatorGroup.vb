' Supplies the validators run for a price list, in order: currency, name and existence, supplier,
' duplicate details, then the dated-price check.
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.PriceList

Namespace Validation.PriceList
    Public Class PriceListValidatorGroup : Inherits DTOValidatorGroup

        Public Property CurrencyValidator As IDTOValidator

        Public Property PriceListValidator As IDTOValidator

        Public Property SupplierValidator As IDTOValidator

        Public Property DuplicatePriceListDetailsValidator As IDTOValidator

        Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
            Get
                ' A new list and a new MustHaveNoDatesPrice are created on every read. Injected
                ' properties that were never set appear as Nothing entries.
                Return New IDTOValidator() {CurrencyValidator,
                                            PriceListValidator,
                                            SupplierValidator,
                                            DuplicatePriceListDetailsValidator,
                                            New MustHaveNoDatesPrice()}.ToList
            End Get
        End Property

    End Class
End Namespace
