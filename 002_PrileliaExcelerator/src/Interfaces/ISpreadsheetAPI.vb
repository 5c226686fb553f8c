' Extends the designer API with runtime spreadsheet work: correcting range names, reading
' undefined ranges, copying sheets and workbooks, renaming, deleting ranges, fast entry, worksheet
' creation and messages. Its three handler properties use delegate types declared in
' SpreadsheetAPIBase, and the host assigns them.
Imports Prilelia.Excelerator.SpreadsheetInterface
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.Designer
Namespace Prilelia.Excelerator.Interfaces
Public Interface ISpreadsheetAPI
    Inherits ISpreadsheetDesignerAPI

#Region " Public Properties "

    Property RebindRange As SpreadsheetAPIBase.Rebind
    Property RangeAddValidationErrorHandler As SpreadsheetAPIBase.RangeAddValidationErrorDelegate
    Property RangeAddTooltipErrorHandler As SpreadsheetAPIBase.RangeAddTooltipErrorDelegate
    ReadOnly Property IsBrowsePresent As Boolean
    ReadOnly Property CheckFastEntry As Boolean

#End Region ' Public Properties

#Region " Public Methods "

    Sub CorrectRangeNames()
    ''' <summary>
    ''' Because the parameter is ByRef, the implementation writes the entered company into the
    ''' caller's variable.
    ''' </summary>
    Sub GetEnteredCompany(ByRef company As String)

    Function UndefinedRangeExist(propertyName As String) As Boolean
    Function GetUndefinedStringRangeValue(propertyName As String, index As Integer) As String

    Sub CopySheet(newSheetName As String)

    Sub DeleteRange(rangeName As String, extendedAttributes As ExtendedRangeAttributes)

    Function DateFormat() As String

    Function BuildFilePath(filePath As String, fileName As String) As String

    Sub CopyWorkbook(fullPath As String)

    Sub SelectLineOnSheet(offset As Integer)
    Sub RenameSheet(newName As String)

    ''' <summary>
    ''' Carries the entered text as a string. It sits beside the fast-entry controls that follow.
    ''' </summary>
    Event ValueEnteredEvent(enteredValue As String)

    ''' <summary>
    ''' Fast entry has four controls, start, stop, suspend and resume, so an implementation must
    ''' handle a suspend and resume pair inside one start and stop span.
    ''' </summary>
    Sub StartFastEntry()
    Sub StopFastEntry()
    Sub SuspendFastEntry()
    Sub ResumeFastEntry()
    Sub ClearCurrentRow()
    Function GetUnusedRanges() As List(Of String)
    Function IsEditing() As Boolean
    Sub DeleteRanges(deleteRangeNames As List(Of String))

    Function CreateWorksheet(afterWorksheet As String, worksheetName As String) As Boolean
    Sub ShowMessage(message As String)


#End Region ' Public Methods

End Interface
End Namespace
