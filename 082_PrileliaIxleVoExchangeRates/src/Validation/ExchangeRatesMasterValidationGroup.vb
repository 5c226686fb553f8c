' Bundles the exchange-rate checks into one group. Each check is a settable property; the
' existence check is exposed on its own, and the rest are returned as an ordered list.
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Common.Validation

Namespace Validation

    Public Class ExchangeRatesMasterValidationGroup
        Inherits MasterDTOValidatorGroup

        Public Property ExchangeRateExists As IDTOValidator

        Public Property ValidYear As IDTOValidator
        Public Property TypeNotBlank As IDTOValidator
        Public Property BaseNotBlank As IDTOValidator
        Public Property CodeNotBlank As IDTOValidator
        Public Property CurrencyBaseExists As IDTOValidator

        Public Property ExchangeRateGiven As IDTOValidator
        Public Property SpotDate As IDTOValidator
        Public Property PeriodIndicator As IDTOValidator

        Public Property ExchangeRateSignificantDigits As IDTOValidator


        Protected Overrides ReadOnly Property MasterRecordExistsValidator As IDTOValidator
            Get
                Return ExchangeRateExists
            End Get
        End Property

        Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
            Get
                ' The order matters. CurrencyBaseExists fills BaseRecordDTO, which SpotDate,
                ' PeriodIndicator and ExchangeRateSignificantDigits then read without a null
                ' check. A new list is built on each call, and any unset property appears as a
                ' Nothing entry.
                Return New IDTOValidator() {ValidYear, TypeNotBlank, BaseNotBlank, CodeNotBlank, CurrencyBaseExists, ExchangeRateGiven, SpotDate, PeriodIndicator, ExchangeRateSignificantDigits}.ToList
            End Get
        End Property

    End Class

End Namespace
