''' <summary>
''' Answers whether a record exists that matches all five given key values.
''' </summary>
Public Interface ICEVATRegDAO
    Function Exist(company As String, tranNo As String, cussSupp As String, yearPeriod As String, transType As String) As Boolean

End Interface
