''' <summary>
''' Flat record of one journal transaction line. It holds account, analysis and element codes,
''' currency code, type and exchange rate, and journal, base and report amounts. It also holds
''' periods and year, journal, posting and transaction dates, and source and history references.
''' There is no base type, attribute or logic, so each property is an independent auto-property. The
''' three DateTime fields default to DateTime.MinValue and the numeric fields to zero when unset, so
''' a zero amount cannot be told apart from a missing one.
''' </summary>
Public Class NLtranDTO
    Public Property AccountCode As String
    Public Property AnalysisCode1 As String
    Public Property AnalysisCode2 As String
    Public Property AnalysisCode3 As String
    Public Property BatchReference As String
    Public Property CurrencyAmount As Double
    Public Property CurrencyCode As String
    Public Property CurrencyType As String
    Public Property Element1 As String
    Public Property Element2 As String
    Public Property Element3 As String
    Public Property Element4 As String
    Public Property Element5 As String
    Public Property ExchangeRate As Double
    Public Property FromPeriod As String
    Public Property HistoryRef As String
    Public Property JournalAmount As Double
    Public Property JournalDate As DateTime
    Public Property JournalDesc As String
    Public Property JournalNumber As String
    Public Property Multidiv As String
    Public Property NlContra As String
    Public Property Nlyear As String
    Public Property Origin As String
    Public Property PostDate As DateTime
    Public Property Postingcode As String
    Public Property PreBaseAmt As Double
    Public Property PreReptAmt As Double
    Public Property ProjectCode As String
    Public Property ExpRevCode As String
    Public Property ReportAmount As Double
    Public Property RevalueStatus As String
    Public Property Seq As String
    Public Property Source1 As String
    Public Property Source2 As String
    Public Property Spare As String
    Public Property TransPeriod As String
    Public Property TransactionDate As DateTime
    Public Property TransactionGroup As String
    Public Property VatCode As String
    ''' <summary>
    ''' The only Long field; the others are strings, Doubles or DateTimes.
    ''' </summary>
    Public Property LuniqueNo As Long

End Class
