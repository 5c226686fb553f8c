''' <summary>
''' Holds three string keys naming Sage enumeration types, each equal to its constant's name.
''' </summary>
Public Class SageEnumConstant

    Public Const TradingAccountType As String = "TradingAccountType"
    Public Const PaymentDueFrom As String = "PaymentDueFrom"
    Public Const StatementLayout As String = "StatementLayout"

End Class
