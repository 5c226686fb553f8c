''' <summary>
''' Spring concurrency failure raised for a purchase order line changed after it was read; the
''' message carries the order and line numbers.
''' </summary>
Public Class POReceiptPOUpdateConcurrencyException
    Inherits Spring.Dao.ConcurrencyFailureException


    Public Sub New(ByVal orderNumber As String, ByVal lineNumber As Integer)
        MyBase.New(String.Format("The purchase order line record ({0}/{1} you attempted to edit modified by another user after you got the original value. The edit or delete operation was canceled ", orderNumber, lineNumber.ToString))


    End Sub
End Class
