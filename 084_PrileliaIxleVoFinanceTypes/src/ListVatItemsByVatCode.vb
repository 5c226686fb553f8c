' VAT items keyed by VAT code, where adding an item merges it into any existing entry for the same
' code.
Imports System.Collections.ObjectModel

Public Class ListVatItemsByVatCode
    Inherits KeyedCollection(Of String, VATItemDTO)

    Public Sub DebugMe()

        For Each item As VATItemDTO In Items

            item.DebugMe()
        Next
    End Sub

    Protected Overrides Function GetKeyForItem(item As VATItemDTO) As String
        Return item.VatCode

    End Function

    ''' <summary>
    ''' Add and Insert both route here. Blank codes are dropped without error, and a repeated code
    ''' is summed into the stored item, so the new object is never stored and the first one is
    ''' changed.
    ''' </summary>
    Protected Overrides Sub InsertItem(index As Integer, vatItem As VATItemDTO)
        If String.IsNullOrWhiteSpace(vatItem.VatCode) Then Return
        If Me.Contains(vatItem.VatCode) Then
            Me(vatItem.VatCode).AddTo(vatItem)
        Else
            MyBase.InsertItem(index, vatItem)
        End If

    End Sub


End Class
