' Declares the editable business-object shape of a price list tied to an account, with its
' currency, mode and save-option settings and a byte-array row stamp.
Imports Prilelia.DTO.Base.Core
Namespace PriceList
Public Interface IPriceListDTO
    Inherits IEditableBusinessObject
    Property Account As String
    Property AccountName As String
    Property PriceList As String
    Property PriceListDescription As String
    Property CurrencyCode As String
    Property Mode As EnumPriceListMode
    Property SaveOption As PriceListSaveOption
    Property RowStamp As Byte()
End Interface
End Namespace
