' Declares the data access contract for exchange rates. Besides the inherited master-record
' operations, it downloads rates for a set of ranges, lists currency types, codes and years, and
' counts all records.
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Data

    Public Interface IExchangeRatesDAO
        Inherits IMasterRecordDAO(Of ExchangeRateDTO)

        Function Download(exchangeRateDownloadRanges As ExchangeRateDownloadRanges) As List(Of ExchangeRateDTO)
        Function GetCurrencyTypes() As List(Of CurrencyTypeDTO)
        Function GetCurrencyCodes() As List(Of CurrencyCodeDTO)
        Function GetCurrencyYears() As List(Of String)
        Function CountAll() As Integer

    End Interface

End Namespace
