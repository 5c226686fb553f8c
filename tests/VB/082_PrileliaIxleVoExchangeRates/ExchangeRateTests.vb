Imports Prilelia.IxleVo.ExchangeRates
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Xunit

Namespace IxleVoExchangeRates

    <Collection("IxleVo company")>
    Public Class ExchangeRateTests
        Implements IClassFixture(Of RatesCompany)

        Private ReadOnly _company As RatesCompany
        Private ReadOnly _api As ExchangeRatesAPI

        Public Sub New(company As RatesCompany)
            _company = company
            ' This runs before every test, so the licence cleared by the unlicensed test is back
            ' on for the others.
            _company.Licence.Summary.IsLicenced = True
            _api = company.GetObject(Of ExchangeRatesAPI)("ExchangeRatesAPI")
        End Sub

        ''' <summary>
        ''' Children is exposed as a more general type, so it is cast to ExchangeRateDTOList to add
        ''' each rate in argument order.
        ''' </summary>
        Private Shared Function Rates(ParamArray items As ExchangeRateDTO()) As ExchangeRateBaseDTO
            Dim result As New ExchangeRateBaseDTO()
            For Each item In items
                DirectCast(result.Children, ExchangeRateDTOList).Add(item)
            Next
            Return result
        End Function

        Private Shared Function Rate(code As String, period As String, value As Double, row As Integer) As ExchangeRateDTO
            ' Every rate is a GBP-based spot (SPT) rate for year 26. SourceId carries the sheet
            ' row that validation messages report back.
            Return New ExchangeRateDTO() With {.Base = "GBP", .Year = "26", .Code = code, .Type = "SPT", .Period = period, .ExchangeRate = value, .SourceId = row}
        End Function

        Private Function Download(code As String) As List(Of ExchangeRateDTO)
            ' Each range is narrowed to one code, year 26 and type SPT, so a call returns only
            ' that currency's spot rates.
            Return _api.Download(New ExchangeRateDownloadRanges() With {.FromCode = code, .ToCode = code, .FromYear = "26", .ToYear = "26", .FromType = "SPT", .ToType = "SPT"})
        End Function

        <Fact>
        Public Sub RatesAreDownloadedWithinTheRanges()
            Dim euro = Assert.Single(Download("EUR"))
            Assert.Equal(1.15, euro.ExchangeRate.Value, 6)
            Assert.Equal("Euro", euro.Description.Trim())
        End Sub

        <Fact>
        Public Sub NewRateIsSavedAndDownloaded()
            Assert.Empty(_api.Save(Rates(Rate("USD", "4", 1.27, 1))).ErrorList)
            Assert.Contains(Download("USD"), Function(r) r.ExchangeRate.Value = 1.27)
        End Sub

        <Fact>
        Public Sub BadRatesComeBackPerRowAndAnExistingRateIsAWarning()
            ' Each row breaks a different rule: row 3 has no rate, row 4 has period 13 and row 6
            ' has the unknown currency XYZ. Each message must carry its own row's SourceId.
            Dim errors = _api.Validate(Rates(New ExchangeRateDTO() With {.Base = "GBP", .Year = "26", .Code = "EUR", .Type = "SPT", .Period = "5", .SourceId = 3}, Rate("EUR", "13", 1.1, 4), Rate("XYZ", "04", 1.5, 6)))
            Assert.Contains(errors, Function(e) e.SourceId = 3 AndAlso e.MessageId = "ExchangeRatesAPIError.ExchangeRateNeeded")
            Assert.Contains(errors, Function(e) e.SourceId = 4 AndAlso e.MessageId = "ExchangeRatesAPIError.InvalidPeriod")
            Assert.Contains(errors, Function(e) e.SourceId = 6 AndAlso e.MessageId = "ExchangeRatesAPIError.CurrencyNotFound")

            ' A valid EUR rate for a period that already holds a rate comes back as a single
            ' warning, not an error, tied to row 5.
            Dim existing = _api.Validate(Rates(Rate("EUR", "03", 1.16, 5)))
            Dim warning = Assert.IsType(Of Prilelia.DTO.Base.WarningMessageDTO)(Assert.Single(existing))
            Assert.Equal(5, warning.SourceId)
        End Sub

        <Fact>
        Public Sub ARateWithinTheCurrencysSignificantDigitsPassesUnderACommaCulture()
            Dim keys = _company.GetObject(Of Prilelia.IxleVo.Common.Types.Interfaces.ISystemKeyDAO)("SystemKeyDAO")
            ' The significant-digits validator is taken straight from the validation group so it
            ' can be tested alone. The currency allows 6 significant digits, and 1.23456 has six.
            Dim validator = _company.GetObject(Of Prilelia.IxleVo.ExchangeRates.Validation.ExchangeRatesMasterValidationGroup)("ExchangeRatesMasterValidationGroup").ExchangeRateSignificantDigits
            Dim euro = Rate("EUR", "04", 1.23456, 7)
            euro.BaseRecordDTO = New CECurrencyDTO() With {.SignificantDigits = 6}
            Dim culture = Threading.Thread.CurrentThread.CurrentCulture
            ' The key is set to YES and the thread culture switched to de-DE, where the decimal
            ' separator is a comma. The Finally block restores both, so later tests see the usual
            ' culture and the key back at NO.
            keys.CreateKey("CODDA0659", "YES", "")
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Try
                Assert.True(validator.Validate(euro))
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
                keys.UpdateKey("CODDA0659", "NO")
            End Try
        End Sub

        <Fact>
        Public Sub UnlicensedSaveIsRefused()
            _company.Licence.Summary.IsLicenced = False
            Assert.ThrowsAny(Of Exception)(Sub() _api.Save(Rates(Rate("USD", "6", 1.3, 1))))
            ' The licence is restored before the download, so the check that 1.3 was not stored
            ' runs as a licensed call.
            _company.Licence.Summary.IsLicenced = True
            Assert.DoesNotContain(Download("USD"), Function(r) r.ExchangeRate.Value = 1.3)
        End Sub
    End Class
End Namespace
