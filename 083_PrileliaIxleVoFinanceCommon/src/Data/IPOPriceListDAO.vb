' IPriceListDAO plus an existence test scoped to both an account and a price list.
Namespace Data
    Public Interface IPOPriceListDAO
        Inherits IPriceListDAO

        Function Exist(ByVal account As String, ByVal priceList As String) As Boolean
    End Interface
End Namespace
