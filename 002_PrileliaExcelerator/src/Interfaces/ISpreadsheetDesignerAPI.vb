' Declares the design-time operations on ranges: selecting, adding, resizing, deleting and
' validating ranges, saving and loading range definitions, versioning, and workbook markers.
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Designer
Imports Prilelia.Excelerator.ExcelInterface
Imports Prilelia.Excelerator.MetaData

Namespace Prilelia.Excelerator.Interfaces
Public Interface ISpreadsheetDesignerAPI

#Region " Public Methods "

    Function ActiveSheetTotalRows() As Integer
    Function SelectRange(propertyName As PropertyName) As RangeDetailsDTO
    ''' <summary>
    ''' newSize is ByRef, so the implementation can hand back a size other than the one requested.
    ''' </summary>
    Sub ResizeDetailRanges(ByRef newSize As Integer, extendedAttributes As ExtendedRangeAttributes)
    Sub SaveToRangeDefinition(fileName As String)
    Function LoadRangeDefinition(fileName As String, extendedAttributes As ExtendedRangeAttributes) As Boolean
    Sub UpdateRangeVersion()
    Function IsMarkerAdded(component As String) As Boolean
    Function AddSelectedRangeToSpreadsheet(excelRangeMetaData As ExcelMetaDataField, rowsToAdd As Integer, defaultExtendedAttributes As ExtendedRangeAttributes) As RangeDetailsDTO
    Sub FocusToNextCell(addedRange As RangeDetailsDTO)
    ''' <summary>
    ''' One overload returns the errors as ErrorMessageDTO items and takes a flag named for throwing
    ''' on error; the other returns nothing.
    ''' </summary>
    Function ValidateRanges(throwExceptionOnError As Boolean) As List(Of ErrorMessageDTO)
    Sub ValidateRanges()
    Sub AddMarkerToWorkbook(marker As String)
    Sub DeleteMarkerFromWorkbook(marker As String)
    ''' <summary>
    ''' propertyName is ByRef, so the implementation can replace the caller's PropertyName.
    ''' </summary>
    Sub DeleteRangeFromSpreadsheet(ByRef propertyName As PropertyName, extendedAttributes As ExtendedRangeAttributes)

#End Region ' Public Methods

End Interface
End Namespace
