Imports Prilelia.Excelerator.IxleVo.Finance
Imports Prilelia.IxleVo.Finance.Types.CE

''' <summary>
''' The exchange rates sheet: a row per rate (base, year, currency, type, period or spot date),
''' downloaded by ranges chosen on the download form, validated and saved through the exchange
''' rates API.
''' </summary>
Public Class Excelerator
    Inherits MasterExceleratorBase(Of IExchangeRatesAPI, ExchangeRateDTO, ExchangeRateDTOList, ExchangeRateBaseDTO)

    ''' <summary>
    ''' What the download form offers and what it chose: the currencies, types and years of the
    ''' company, the last period of its year, and whether a range of the sheet has one cell only
    ''' (then one value must be chosen for it).
    ''' </summary>
    Public Class DownloadParameters
        Public Property ExchangeRateDownloadRanges As New ExchangeRateDownloadRanges
        Public Property CurrencyTypeList As List(Of CurrencyTypeDTO)
        Public Property CurrencyCodeList As List(Of CurrencyCodeDTO)
        Public Property CurrencyYearList As List(Of String)
        Public Property LastPeriod As Short
        Public Property SingleBaseOnly As Boolean
        Public Property SingleYearOnly As Boolean
        Public Property SingleTypeOnly As Boolean
        Public Property SingleCodeOnly As Boolean
    End Class

    Public Sub New(api As IExchangeRatesAPI)
        MyBase.New(api)
    End Sub

    Protected Overrides ReadOnly Property ProgramName As String
        Get
            Return "ExchangeRatesExcelerator"
        End Get
    End Property

    Public Overrides ReadOnly Property KeyRangeName As String
        Get
            Return RangeNames.Code
        End Get
    End Property

    Protected Overrides ReadOnly Property RecordExistsOptionKey As String
        Get
            Return "ExchangeRatesShowRecordExists"
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidateAllOptionKey As String
        Get
            Return "ExchangeRatesValidateAll"
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidateUnchangedFieldsOptionKey As String
        Get
            Return "ExchangeRatesValidateUnchangedFields"
        End Get
    End Property

    Protected Overrides ReadOnly Property ExistsMessageID As String
        Get
            Return "ExchangeRateExists"
        End Get
    End Property

    ''' <summary>
    ''' The form's choices for this sheet, from the company's currencies and calendar.
    ''' </summary>
    Public Function GetDownloadParameters() As DownloadParameters
        Dim lastPeriod As String = Nothing
        MasterAPI.GetSystemKeys(New List(Of String) From {"LASTPERIOD"}).TryGetValue("LASTPERIOD", lastPeriod)
        Return New DownloadParameters With {
            .CurrencyTypeList = MasterAPI.GetCurrencyTypes(),
            .CurrencyCodeList = MasterAPI.GetCurrencyCodes(),
            .CurrencyYearList = MasterAPI.GetCurrencyYears(),
            .LastPeriod = If(String.IsNullOrWhiteSpace(lastPeriod), 12S, CShort(lastPeriod)),
            .SingleBaseOnly = SpreadsheetIOAPI.GetRowCount(RangeNames.Base) = 1,
            .SingleYearOnly = SpreadsheetIOAPI.GetRowCount(RangeNames.Year) = 1,
            .SingleTypeOnly = SpreadsheetIOAPI.GetRowCount(RangeNames.Type) = 1,
            .SingleCodeOnly = SpreadsheetIOAPI.GetRowCount(RangeNames.Code) = 1}
    End Function

    ''' <summary>
    ''' Asks for the rates to download and puts them on the sheet as the form's clear option says.
    ''' </summary>
    Public Sub Download()
        If ValidateRanges().Any() Then Return
        Dim parameters = GetDownloadParameters()
        Dim form As New DownloadDetailsForm()
        Dim clearOption = form.ShowForm(parameters)
        If form.DownloadProcess AndAlso clearOption.HasValue Then DownloadRates(parameters.ExchangeRateDownloadRanges, clearOption.Value)
    End Sub

    ''' <summary>
    ''' Puts the rates of the given ranges on the sheet; returns how many there were.
    ''' </summary>
    Public Function DownloadRates(ranges As ExchangeRateDownloadRanges, clearOption As DownloadClearOption) As Integer
        Dim rates = MasterAPI.Download(ranges)
        SpreadsheetIOAPI.PutDTOListToSheet(rates, GetStartingPoint(clearOption))
        Return rates.Count
    End Function
End Class
