' Builds CurrencyConvDTO descriptors that say how to turn an amount in one currency into a base
' currency: the rate, whether to multiply or divide, and the decimal places for each side. Four
' ledger subclasses supply a default year, period and currency type from their own configuration
' keys. The public Create overloads fill in the missing arguments and all reach the private
' seven-argument Create. That method reads the currency record through CECurrencyDAO, picks a rate
' through CERateDAO according to the record's frequency, and on a miss retries once with base and
' currency swapped. Failures throw CurrencyConversionException subclasses, and
' CreateCurrencyValidatorMessage turns these into error message actions. CECurrencyDAO, CERateDAO
' and TodaysDate are public settable properties that no constructor fills, so they must be
' assigned before any Create or CreateNoConversion call.
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Validation
Imports Prilelia.IxleVo.Common.Core
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Financial

''' <summary>
''' Each getter calls SageConfig.GetString with a PL-prefixed key on every access, and the factory
''' itself keeps no copy.
''' </summary>
Public Class PLCurrencyFactory : Inherits CurrencyFactory
  Public Sub New()
  End Sub

  Protected Overrides ReadOnly Property DefaultPeriod As String
    Get
      Return SageConfig.GetString("PLPERIOD")
    End Get
  End Property
  Protected Overrides ReadOnly Property DefaultType As String
    Get
      Return SageConfig.GetString("PLCURRTYPE")
    End Get
  End Property
  Protected Overrides ReadOnly Property DefaultYear As String
    Get
      Return SageConfig.GetString("PLYEAR")
    End Get
  End Property
End Class

''' <summary>
''' Same pattern as PLCurrencyFactory, using the SL-prefixed keys.
''' </summary>
Public Class SLCurrencyFactory : Inherits CurrencyFactory
  Public Sub New()
  End Sub

  Protected Overrides ReadOnly Property DefaultPeriod As String
    Get
      Return SageConfig.GetString("SLPERIOD")
    End Get
  End Property
  Protected Overrides ReadOnly Property DefaultType As String
    Get
      Return SageConfig.GetString("SLCURRTYPE")
    End Get
  End Property
  Protected Overrides ReadOnly Property DefaultYear As String
    Get
      Return SageConfig.GetString("SLYEAR")
    End Get
  End Property
End Class

''' <summary>
''' Same pattern as PLCurrencyFactory, using the CB-prefixed keys.
''' </summary>
Public Class CBCurrencyFactory : Inherits CurrencyFactory
  Public Sub New()
  End Sub

  Protected Overrides ReadOnly Property DefaultPeriod As String
    Get
      Return SageConfig.GetString("CBPERIOD")
    End Get
  End Property
  Protected Overrides ReadOnly Property DefaultType As String
    Get
      Return SageConfig.GetString("CBCURRTYPE")
    End Get
  End Property
  Protected Overrides ReadOnly Property DefaultYear As String
    Get
      Return SageConfig.GetString("CBYEAR")
    End Get
  End Property
End Class

''' <summary>
''' Same pattern as PLCurrencyFactory, using the NL-prefixed keys.
''' </summary>
Public Class NLCurrencyFactory : Inherits CurrencyFactory
  Public Sub New()
  End Sub

  Protected Overrides ReadOnly Property DefaultPeriod As String
    Get
      Return SageConfig.GetString("NLPERIOD")
    End Get
  End Property
  Protected Overrides ReadOnly Property DefaultType As String
    Get
      Return SageConfig.GetString("NLCURRTYPE")
    End Get
  End Property
  Protected Overrides ReadOnly Property DefaultYear As String
    Get
      Return SageConfig.GetString("NLYEAR")
    End Get
  End Property
End Class

Public MustInherit Class CurrencyFactory : Inherits SageBusinessObject : Implements ICurrencyFactory

  Protected MustOverride ReadOnly Property DefaultPeriod As String
  Protected MustOverride ReadOnly Property DefaultYear As String
  Protected MustOverride ReadOnly Property DefaultType As String

  Public Property CECurrencyDAO As ICECurrencyDAO
  Public Property CERateDAO As ICERateDAO
  ''' <summary>
  ''' Read only by the one-argument Create, which uses its FullDate as the spot date.
  ''' </summary>
  Public Property TodaysDate As ITodaysDate

#Region "Constructors"
  Public Sub New()
    'required for MEF
  End Sub
#End Region

#Region "Methods & properties"
  ''' <summary>
  ''' Every ledger factory takes its base from NLBASECURR here. The spot date only affects the
  ''' result when the currency record's frequency is "S".
  ''' </summary>
  Public Function Create(currency As String) As CurrencyConvDTO Implements ICurrencyFactory.Create
    Return Create(SageConfig.GetString("NLBASECURR"),
                  DefaultYear, currency, DefaultType, TodaysDate.FullDate, DefaultPeriod, False)
  End Function
  Public Function Create(currency As String, spotDate As Date?, period As String, year As String) As CurrencyConvDTO Implements ICurrencyFactory.Create
    Return Create(SageConfig.GetString("NLBASECURR"),
                  year, currency, DefaultType, spotDate, period, False)
  End Function
  Public Function Create([base] As String, currency As String, spotDate As Date?) As CurrencyConvDTO Implements ICurrencyFactory.Create
    Return Create([base], DefaultYear, currency, DefaultType, spotDate, DefaultPeriod, False)
  End Function

  ''' <summary>
  ''' Unlike the shorter overloads, this one and the six-argument overload take the caller's type
  ''' instead of DefaultType.
  ''' </summary>
  Public Function Create(year As String,
                         currency As String,
                         type As String,
                         spotDate As Date?,
                         period As String) As CurrencyConvDTO Implements ICurrencyFactory.Create
    Return Create(SageConfig.GetString("NLBASECURR"),
                  year, currency, type, spotDate, period)
  End Function


  Public Function Create([base] As String,
                         year As String,
                         currency As String,
                         type As String,
                         spotDate As Date?,
                         period As String) As CurrencyConvDTO Implements ICurrencyFactory.Create
    Return Create([base], year, currency, type, spotDate, period, False)
  End Function

  ''' <summary>
  ''' Uses BASECURR rather than the NLBASECURR key that the Create overloads use.
  ''' </summary>
  Public Function CreateNoConversion() As CurrencyConvDTO Implements ICurrencyFactory.CreateNoConversion
    Return CreateNoConversion(SageConfig.GetString("BASECURR"))
  End Function
  Public Function CreateNoConversion([base] As String) As CurrencyConvDTO Implements ICurrencyFactory.CreateNoConversion

    Dim newObj As CurrencyConvDTO = New CurrencyConvDTO
    With newObj
      .Base = [base]
      .Currency = [base]
      .CurrencyType = ""
      .SpotDate = Nothing
      .Period = ""
      .IsReversed = False
      .Year = ""
    End With

    ' Passes base as both base and currency with an empty year, type and period.
    ' FindFrequencyForType therefore receives an empty type, and the rate is 1 with operator "*".
    Return CreateNoConversion([base], "", [base], "", Nothing, "", False)

  End Function

  ''' <summary>
  ''' Builds an identity conversion: rate 1.0 with "*" leaves amounts unchanged. Decimal places come
  ''' from SageConfig.LocDp when base equals BASECURR; otherwise they come from the closest currency
  ''' record, and a missing record throws CurrencyMissingException carrying the base code.
  ''' </summary>
  Private Function CreateNoConversion([base] As String,
                                      year As String,
                                      currency As String,
                                      type As String,
                                      spotDate As Date?,
                                      period As String,
                                      isReverse As Boolean) As CurrencyConvDTO
    Dim curr As CurrencyConvDTO = New CurrencyConvDTO(
      ) With {.Base = [base], ' pdq 4112
              .Currency = currency,
              .CurrencyType = type,
              .SpotDate = spotDate,
              .Period = period,
              .IsReversed = isReverse,
              .Year = year}
    With curr
      .ExchangeRate = 1.0
      .ConversionOperator = "*"
      .Frequency = CECurrencyDAO.FindFrequencyForType(type)

      'Aviod unnecessary call to SM if currency/base currency is base
      If [base] = SageConfig.GetString("BASECURR") Then
        .DecimalPlaces = SageConfig.LocDp
      Else
        Dim CECurrency As CECurrencyDTO = CECurrencyDAO.GetClosest([base])
        If CECurrency Is Nothing Then
          Throw New CurrencyMissingException("Currency not found", [base])
        Else
          .DecimalPlaces = CECurrency.DecimalPlaces ' Currency conversion decimal places
        End If
      End If

      ' Setting BaseDp equal to DecimalPlaces means rounding to either gives the same figure.
      .BaseDp = .DecimalPlaces ' will give result as to no conversions
    End With
    Return curr


  End Function

  ''' <summary>
  ''' Core lookup. isReverse marks the single retry with base and currency swapped; a second miss
  ''' throws instead of recursing again.
  ''' </summary>
  Private Function Create([base] As String,
                          year As String,
                          currency As String,
                          type As String,
                          spotDate As Date?,
                          period As String,
                          isReverse As Boolean) As CurrencyConvDTO

    ' A four-character year keeps its last two characters, so "1234" becomes "34". Other lengths,
    ' such as a five-character yy-ww value, pass through unchanged.
    year = If(year.Length = 4, year.Substring(2), year)


    'EA 6863 sagedb switches Year to yy
    'Wrong year & 2  characters for the Year
    'EA 7174 sagedb switches Year to ww  (week of year in Calendar dates style yy-ww
    'Wrong year & character for the Year except 14 weeks of type WW need yy-ww

    If String.IsNullOrWhiteSpace(currency) OrElse [base].TrimEnd() = currency.TrimEnd() Then
      ' Blank currency, or a currency equal to base after trimming trailing spaces ("USD  " versus
      ' "USD"), needs no rate lookup. It gets the identity conversion with the trimmed year.
      Return CreateNoConversion([base], year, currency, type, spotDate, period, isReverse)
    End If

    ' The DTO is filled before any lookup so that every exception thrown below carries the
    ' requested parameters.
    Dim curr As CurrencyConvDTO = New CurrencyConvDTO(
      ) With {.Base = [base], ' pdq 4112
              .Currency = currency,
              .CurrencyType = type,
              .SpotDate = spotDate,
              .Period = period,
              .IsReversed = isReverse,
              .Year = year}
    With curr
      Dim ce As IxleVo.Finance.Types.CE.CECurrencyDTO = CECurrencyDAO.GetData([base], year, currency, type)
      If ce Is Nothing Then
        'if base currency/year doesn't exist
        If Not isReverse Then
          ' Retry as currency-to-base. If that also finds no record, the exception's DTO holds the
          ' swapped pair and IsReversed True.
          Return Me.Create(currency, year, [base], type, spotDate, period, True) ' so try with reversed currency
        Else
          Throw New CurrencyMissingException(curr)
        End If
      End If
      ' Frequency decides which rate query runs below. It is also set on the DTO before any
      ' rate-missing exception, so that exception's message shows only the matching period or spot
      ' date.
      .Frequency = ce.Frequency
      ' spot date rates must be as specified   ' pdq 3335

      Dim Days As Date? = Nothing ' was integer

      ' Only the "P" branch uses this value, so it holds the period for "P" and is empty
      ' otherwise.
      Dim numeratorPeriodOrDays = If(.Frequency = "P", .Period, String.Empty)

      ' Find exchange rate using appropriate algorithm for frequency
      Dim rate As CERateDTO

      Select Case .Frequency
        Case "P" ' Using period algorithm

          'EA 6811
          rate = CERateDAO.GetClosestRate([base], .Year, currency, .CurrencyType, numeratorPeriodOrDays)
        Case "S" ' spot date
          ' A spot-rate currency cannot be resolved without a date, so this throws before any rate
          ' query.
          If Not .SpotDate.HasValue Then
            Throw New CurrencySpotDateMissingException(curr)
          End If
          ' The spot query takes no year, so the rate is found from the date alone.
          Days = .SpotDate
          '******************************************************************************************'
          '****** This line removes the year from the WH query to find a spot rate from NL (WW)   ****'
          '******************************************************************************************'
          rate = CERateDAO.GetClosestRate([base], currency, .CurrencyType, Days) ' we want to buy numeraire with the exchange rates denominated
        Case Else ' using year algorithm
          ' Any frequency other than "P" or "S", including an empty one, falls back to the year
          ' query.
          rate = CERateDAO.GetClosestRate([base], .Year, currency, .CurrencyType)
      End Select

      If rate Is Nothing Then
        ' The reversed attempt is made only when a record exists for the swapped pair; otherwise
        ' the current DTO is reported as rate-missing.
        If Not isReverse AndAlso CECurrencyDAO.GetData(currency, year, [base], type) IsNot Nothing Then
          Return Me.Create(currency, year, [base], type, spotDate, period, True) ' so try with reversed currency
        Else
          Throw New CurrencyRateMissingException(curr)
        End If
      End If


      'getcurrency_details for required currency
      .ConversionOperator = ce.ConversionOperator
      ' On the reversed path ce is the swapped pair's record, so these decimal places belong to
      ' the caller's original base.
      .DecimalPlaces = ce.DecimalPlaces ' Currency conversion decimal places
      ' ExchangeRate is nullable, and .Value throws InvalidOperationException when the found rate
      ' has no value.
      .ExchangeRate = rate.ExchangeRate.Value

      If .IsReversed Then
        ' A reversed rate is applied the other way round. If the record says divide by 1.25, the
        ' result multiplies by 1.25. Any operator other than "/" becomes "/".
        If ce.ConversionOperator = "/" Then .ConversionOperator = "*" Else .ConversionOperator = "/"
      End If

      'Aviod unnecessary call to SM if currency/base currency is base
      If [base] = SageConfig.GetString("BASECURR") Then
        ' BaseDp is compared against BASECURR, not NLBASECURR. On the reversed path [base] is the
        ' caller's original currency.
        .BaseDp = SageConfig.LocDp
      Else
        Dim BaseCurr As CECurrencyDTO = CECurrencyDAO.GetClosest([base])

        If BaseCurr Is Nothing Then
          Throw New CurrencyMissingException("Currency not found", [base])
        Else
          .BaseDp = BaseCurr.DecimalPlaces
        End If
      End If

    End With
    Return curr

  End Function

#End Region

  ''' <summary>
  ''' The error name is the exception type name with "Exception" removed, so
  ''' CurrencyRateMissingException gives "CurrencyRateMissing". Parameters are the Data values in
  ''' enumeration order: Nothing becomes "", strings are kept, and values of any other type are
  ''' skipped. A skipped value shifts the positions of the parameters after it.
  ''' </summary>
  Public Shared Function CreateCurrencyValidatorMessage(currEx As CurrencyConversionException, sourceID As Object) As ErrorMessageAction(Of IFinancialTransItem)
    Dim ctxException As CurrencyConversionException = currEx
    Dim errorName As String = Replace(currEx.GetType.Name(), "Exception", "")
    Dim paramList As New List(Of String)
    ' About to iterate through the keys collection
    Dim dictEnum As IDictionaryEnumerator = ctxException.Data.GetEnumerator()
    While (dictEnum.MoveNext())
      Dim dictEntry As DictionaryEntry = CType(dictEnum.Current, DictionaryEntry)
      If (dictEntry.Value Is Nothing) Then
        paramList.Add("")
      ElseIf (dictEntry.Value.GetType() = GetType(String)) Then
        paramList.Add(CType(dictEntry.Value, String))
      End If
    End While
    Return New ErrorMessageAction(Of IFinancialTransItem)(errorName, sourceID, paramList.ToArray())
  End Function


End Class
Public Class CurrencyConversionException : Inherits ApplicationException
#Region "Properties"
  Public Property CurrencyConvDTO As CurrencyConvDTO
#End Region

#Region "Constructors"
  Public Sub New()
    MyBase.New()
  End Sub
  Public Sub New(message As String)
    MyBase.New(message)
  End Sub
  ''' <summary>
  ''' Adds six Data entries and keeps the DTO, so callers and CreateCurrencyValidatorMessage can
  ''' report the failing request.
  ''' </summary>
  Public Sub New(currencyConvDTO As CurrencyConvDTO)
    MyBase.New(CreateExceptionMessage(currencyConvDTO))

    With currencyConvDTO
      MyBase.Data.Add("BaseCurrency", .Base)
      MyBase.Data.Add("Currency", .Currency)
      MyBase.Data.Add("Year", .Year)
      MyBase.Data.Add("Type", .CurrencyType)
      MyBase.Data.Add("Period", .Period.GetValueOrDefault())
      ' A missing spot date is recorded as the literal text "Null"; otherwise it is the short date
      ' string in the current culture.
      MyBase.Data.Add("SpotDate", If(.SpotDate.HasValue, .SpotDate.Value.ToShortDateString(), "Null"))
    End With
    Me.CurrencyConvDTO = currencyConvDTO
  End Sub
#End Region

#Region "Shared functions"
  ''' <summary>
  ''' The frequency appears only when set. The period appears when the frequency is unknown or "P",
  ''' and the spot date when it is unknown or "S". A currency-missing error thrown before Frequency
  ''' is assigned therefore lists both.
  ''' </summary>
  Private Shared Function CreateExceptionMessage(currencyConvDTO As CurrencyConvDTO) As String
    Dim sb As New System.Text.StringBuilder
    With currencyConvDTO
      sb.Append(String.Format(
        "Error getting conversion details for base:{0}, currency:{1}, year:{2}, type:{3}", .Base, .Currency, .Year, .CurrencyType))
      If .Frequency IsNot Nothing Then
        sb.Append(String.Format(" frequency:{0}", .Frequency))
      End If
      If .Frequency Is Nothing OrElse .Frequency = "P" Then
        sb.Append(String.Format(" period:{0}", .Period.GetValueOrDefault()))
      End If
      If .Frequency Is Nothing OrElse .Frequency = "S" Then
        sb.Append(String.Format(" spot date:{0}", If(.SpotDate.HasValue, .SpotDate.Value.ToShortDateString(), "Null")))
      End If
    End With
    Return sb.ToString()
  End Function
#End Region

End Class

Public Class CurrencyMissingException : Inherits CurrencyConversionException
  Public Sub New()
    MyBase.New()
  End Sub
  Public Sub New(message As String)
    MyBase.New(message)
  End Sub
  ''' <summary>
  ''' The code is stored under "Currency", so CreateCurrencyValidatorMessage yields it as the only
  ''' parameter.
  ''' </summary>
  Public Sub New(message As String, code As String)
    MyBase.New(message)
    MyBase.Data.Add("Currency", code)
  End Sub
  Public Sub New(currencyConvDTO As CurrencyConvDTO)
    MyBase.New(currencyConvDTO)
  End Sub
End Class


Public Class CurrencyRateMissingException : Inherits CurrencyConversionException
  Public Sub New()
    MyBase.New()
  End Sub
  Public Sub New(message As String)
    MyBase.New(message)
  End Sub
  Public Sub New(currencyConvDTO As CurrencyConvDTO)
    MyBase.New(currencyConvDTO)
  End Sub
End Class

Public Class CurrencySpotDateMissingException : Inherits CurrencyConversionException
  Public Sub New()
    MyBase.New()
  End Sub
  Public Sub New(message As String)
    MyBase.New(message)
  End Sub
  Public Sub New(currencyConvDTO As CurrencyConvDTO)
    MyBase.New(currencyConvDTO)
  End Sub
End Class
