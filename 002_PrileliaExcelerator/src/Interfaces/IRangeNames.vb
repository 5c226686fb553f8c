' Maps a PropertyName, a metadata field or a partial name string to a full range name string.
Imports Prilelia.Excelerator.MetaData

Namespace Prilelia.Excelerator.Interfaces
Public Interface IRangeNames


    Function FullRangeName(propertyName As PropertyName) As String
    Function FullRangeName(exMeta As ExcelMetaDataField) As String
    Function FullRangeName(partialName As String) As String

End Interface
End Namespace
