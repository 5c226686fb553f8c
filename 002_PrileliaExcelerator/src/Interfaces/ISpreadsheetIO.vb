' Declares low-level access to a sheet: reading and writing cells by range name and index,
' clearing ranges, listing defined names and sheets, and querying the active cell and selection.
' It raises paired starting and ended events around PutValue and ClearRange, plus sheet-change and
' menu events.
Namespace Prilelia.Excelerator.Interfaces
Public Interface ISpreadsheetIO

#Region " Public Events "

    Event SheetChanged()
    Event MenuSelected()
    Event OnStartingPutValue()
    Event OnEndedPutValue()
    Event OnStartingClearRange()
    Event OnEndedClearRange()
#End Region ' Public Events

#Region " Public Methods "
    Function ActiveCellInRange(rangeName As String) As Integer
    ''' <summary>
    ''' Results use named value tuples, so callers read .Row and .Col here, and .rowIdx and .value
    ''' from GetSelectionRangeValues.
    ''' </summary>
    Function SelectedCellsInRange(rangeName As String) As List(Of (Row As Integer, Col As Integer))

    Function DefinedNameList() As List(Of String)
    Sub SaveCopyAs(newFileName As String)

    Function GetRowCount(rangeName As String) As Integer
    Sub PutValue(idx As Integer, rangeName As String, stringValue As String)
    Sub PutValue(idx As Integer, rangeName As String, dateValue As Date)
    Function GetValue(idx As Integer, rangeName As String) As String
    ''' <summary>
    ''' A typed GetValue(Of T) sits beside the string form. SupportsGetValueByType is a settable
    ''' flag declared with them.
    ''' </summary>
    Function GetValue(Of T)(idx As Integer, rangeName As String) As T
    Function IsFormula(rangeName As String) As Boolean
    Sub ClearRange(rangeName As String)
    Sub ClearRange(rangeName As String, idx As Integer)
    Function GetSheetsName() As List(Of String)

    Function GetRangeValues(rangeName As String) As Object(,)
    Function IsValidRange(rangeName As String) As Boolean
    ReadOnly Property SheetName As String
    Function ValidState() As Boolean

    Sub DisplayExcelAlert(value As Boolean)
    Function GetActiveRangeValue() As Object
    Function IsActiveSelectionInRange(rangeName As String) As Boolean
    Function GetSelectionRangeValues(rangeName As String, minSelection As Integer) As List(Of (rowIdx As Integer, value As Object))
    Property SupportsGetValueByType As Boolean

    Function RangeExistsOnWorkbook(rangeName As String) As Boolean

#End Region ' Public Methods

End Interface
End Namespace
