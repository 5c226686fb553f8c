''' <summary>
''' The state of one product's licence as the summarisers report it to the licence checks and
''' screens.
''' </summary>
Public Class LicenceSummary
    Public Property ProductCode As String
    Public Property ProductName As String
    Public Property Status As LicenceStatus
    Public Property Message As String
    Public Property Expiry As Date
End Class
