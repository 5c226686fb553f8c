' VAT items indexed by line number; adding a second item with an existing number throws.
Imports System.Collections.ObjectModel

Public Class ListVatItemsByLineNumber
    Inherits KeyedCollection(Of Integer, VATItemDTO)


    Protected Overrides Function GetKeyForItem(item As VATItemDTO) As Integer
        Return item.LineNumber

    End Function
End Class
