''' <summary>
''' Builds named-range constants by joining the prefix ExchangeRateDTO and a dot with each
''' constant's own name through NameOf, so Base becomes ExchangeRateDTO.Base; renaming a constant
''' therefore changes its string value as well.
''' </summary>
Public Module RangeNames
    Public Const Base As String = "ExchangeRateDTO." & NameOf(Base)
    Public Const Year As String = "ExchangeRateDTO." & NameOf(Year)
    Public Const Code As String = "ExchangeRateDTO." & NameOf(Code)
    Public Const Type As String = "ExchangeRateDTO." & NameOf(Type)
    Public Const SpotDate As String = "ExchangeRateDTO." & NameOf(SpotDate)
    Public Const Period As String = "ExchangeRateDTO." & NameOf(Period)
    Public Const ExchangeRate As String = "ExchangeRateDTO." & NameOf(ExchangeRate)
    Public Const Description As String = "ExchangeRateDTO." & NameOf(Description)
End Module
