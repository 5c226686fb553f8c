''' <summary>
''' Shared string keys that link metadata fields to display groups.
''' </summary>
Public Module GroupNames
    Public Const ItemDetails As String = "ItemDetails"
    Public Const SupplierDetails As String = "SupplierDetails"
End Module
