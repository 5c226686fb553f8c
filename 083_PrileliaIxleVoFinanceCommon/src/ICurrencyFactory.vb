' Builds CurrencyConvDTO objects from different combinations of currency, base, year, period, type
' and an optional spot date, or builds one with no conversion, with or without a base.
Imports Prilelia.IxleVo.Finance.Types

Public Interface ICurrencyFactory
    Function Create(ByVal currency As String) As CurrencyConvDTO
    ''' <summary>
    ''' Each Create overload has a different parameter count (1, 4, 3, 5, 6), so the count picks the
    ''' overload. Because nearly every parameter is a String, order matters: this overload takes
    ''' period before year, while the five-argument one takes year first. spotDate is Nullable, so
    ''' Nothing may be passed.
    ''' </summary>
    Function Create(ByVal currency As String, ByVal spotDate As System.Nullable(Of DateTime), ByVal period As String, ByVal year As String) As CurrencyConvDTO
    Function Create(ByVal base As String, ByVal currency As String, ByVal spotDate As System.Nullable(Of DateTime)) As CurrencyConvDTO


    Function Create(ByVal year As String, ByVal currency As String,
                    ByVal type As String, ByVal spotDate As System.Nullable(Of DateTime),
                    ByVal period As String) As CurrencyConvDTO
    Function Create(ByVal base As String, ByVal year As String,
                    ByVal currency As String, ByVal type As String,
                    ByVal spotDate As System.Nullable(Of DateTime),
                    ByVal period As String) As CurrencyConvDTO


    Function CreateNoConversion() As CurrencyConvDTO
    Function CreateNoConversion(ByVal base As String) As CurrencyConvDTO

End Interface
