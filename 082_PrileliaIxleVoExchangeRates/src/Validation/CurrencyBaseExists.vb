' Resolves the currency base record that each rate depends on and stores it on the rate's
' BaseRecordDTO, together with a BaseExists flag. An exact lookup by base, year, code and type is
' tried first. When that fails, a best match is built from the closest record, falling back to a
' currency-only match completed with the frequency and description of the type. Later validators
' in the group read BaseRecordDTO.Frequency without checking for Nothing.
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Validation

    Public Class CurrencyBaseExists
        Inherits ExchangeRateValidatorBase

        Public Property CECurrencyDAO As ICECurrencyDAO

        Protected Overrides Function InternalValidate(rateDTO As ExchangeRateDTO) As Boolean
            With rateDTO
                ' CECurrencyDAO must be assigned before validation, because it is dereferenced
                ' here without a check.
                .BaseRecordDTO = CECurrencyDAO.GetData(.Base, .Year, .Code, .Type)

                If .BaseRecordDTO IsNot Nothing Then
                    .BaseExists = True
                Else
                    .BaseExists = False
                    ' BaseExists stays False to mark the record as built rather than found; only a
                    ' failed best match rejects the rate.
                    .BaseRecordDTO = CreateBestBaseMatch(.Base, .Year, .Code, .Type)

                    If .BaseRecordDTO Is Nothing Then
                        Return False
                    End If
                End If
            End With

            Return True
        End Function

        Private Function CreateBestBaseMatch(base As String, year As String, currency As String, type As String) As CECurrencyDTO
            ' The arguments here are ordered base, currency, type, year, which differs from the
            ' GetData order of base, year, code, type.
            Dim res = CECurrencyDAO.GetClosest(base, currency, type, year)
            If res Is Nothing Then
                'There's no Currency , get closest one
                res = CECurrencyDAO.GetClosest(currency)
                If res Is Nothing Then
                    AddMessage("ExchangeRatesAPIError.CurrencyNotFound")
                    Return Nothing
                End If

                'There's no Type, it's a custom type. Search type and populate frequency
                Dim customType = CECurrencyDAO.FindFrequencyDTOForType(type)
                If customType Is Nothing Then
                    AddMessage("ExchangeRatesAPIError.TypeNotFound")
                    Return Nothing
                End If
                ' The currency-only match carries no type data of its own, so the frequency and
                ' description are copied from the type lookup.
                res.Frequency = customType.Frequency
                res.TypeDescription = customType.TypeDescription
            End If

            ' The key fields are overwritten with the requested values, so a match taken from
            ' another year or type describes the requested combination.
            With res
                .Base = base
                .Code = currency
                .Type = type
                .Year = year

                If String.IsNullOrWhiteSpace(.PairCurrencyBase) Then .PairCurrencyBase = .Base
                If String.IsNullOrWhiteSpace(.PairCurrencyCode) Then .PairCurrencyCode = .Code

                ' Missing values get defaults: 6 significant digits, fixed indicator "Y", and
                ' sub-denomination and obsolete indicators "N". A whitespace-only cross currency
                ' becomes empty.
                If Not .SignificantDigits.HasValue Then .SignificantDigits = 6
                If String.IsNullOrWhiteSpace(.CrossCurrency) Then .CrossCurrency = ""
                If String.IsNullOrWhiteSpace(.FixedIndicator) Then .FixedIndicator = "Y"
                If String.IsNullOrWhiteSpace(.SubDenomination) Then .SubDenomination = "N"
                If String.IsNullOrWhiteSpace(.ObsoleteIndicator) Then .ObsoleteIndicator = "N"
            End With


            Return res
        End Function

        ''' <summary>
        ''' Returns True unconditionally for this validator.
        ''' </summary>
        Public Overrides ReadOnly Property IsCritical As Boolean
            Get
                Return True
            End Get
        End Property

    End Class

End Namespace
