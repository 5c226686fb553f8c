' Warns when a price list names a currency that cannot be resolved. It asks the injected
' CurrencyFactory to build a conversion to the list's currency. The base currency, year, currency
' type and period for that conversion come from SageConfig. A Nothing result is treated as an
' unknown currency.
Imports Prilelia.IxleVo.Common.Types.Base
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.PriceList

Namespace Validation.PriceList
    Public Class CurrencyValidator : Inherits SEDTOWarningValidatorBase(Of PriceListBaseDTO)

        Public Property CurrencyFactory As Prilelia.IxleVo.Finance.Common.ICurrencyFactory

        Protected Overloads Overrides Function InternalValidate(Byval objectToValidate As PriceListBaseDTO) As Boolean
            ' FixDate is passed to Create without being assigned, so it carries the default
            ' DateTime value.
            Dim FixDate As DateTime
            Try
                Dim res As Boolean
                res = True

                Dim currency As New Prilelia.IxleVo.Finance.Types.CurrencyConvDTO

                ' A blank or whitespace-only currency code skips the lookup and validates as true.
                If Not String.IsNullOrWhiteSpace(objectToValidate.CurrencyCode)
                    ' Only a Nothing result counts as failure here; the created conversion object
                    ' is not kept.
                    If CurrencyFactory.Create(SageConfig.GetString("NLBASECURR"),
                                              SageConfig.GetString("NLYEAR"),
                                              objectToValidate.CurrencyCode,
                                              SageConfig.GetString("NLCURRTYPE"),
                                              FixDate,
                                              SageConfig.GetString("NLPERIOD")) is Nothing

                        AddMessage("CurrencyValidatorException.InvalidCurrency",
                                    objectToValidate.CurrencyCode)
                        res = False
                    End If
                End If
                Return res
            Catch ex As Exception
                ' Rethrows unchanged, keeping the original stack trace; no message is added for a
                ' factory exception.
                Throw
            End Try
        End Function
    End Class
End Namespace
