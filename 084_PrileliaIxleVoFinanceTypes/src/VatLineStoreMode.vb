''' <summary>
''' Three storage modes for VAT lines, by line, by VAT code or both; StoreByLine is 0 and therefore
''' the default.
''' </summary>
Public Enum VatLineStoreMode
    StoreByLine
    StoreByVatCode
    StoreBoth
End Enum
