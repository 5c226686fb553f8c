' Reads and writes the cells of defined names in the active Excel workbook through a held
' Excel.Application, as the Excel side of ISpreadsheetIO. A name is turned into its range by
' GetExcelRange, and that range is then read, written, cleared, or compared with the user's
' current selection. Writes and clears set EnableEvents back to True when they finish, and they
' leave locked cells alone while the sheet is protected. Row positions handed back are 1-based
' offsets from the named range's first row. CurrentApplication must be set before the other
' members are used, because they reach Excel through it.
Imports System.Collections.ObjectModel
Imports Prilelia.Excelerator.Exceptions
Imports Prilelia.Excelerator.Interfaces

Namespace Prilelia.Excelerator.ExcelInterface
    Public Class ExcelSpreadsheetIO
        Implements ISpreadsheetIO

        ''' <summary>
        ''' Holds the range from the most recent GetExcelRange lookup and is overwritten by each
        ''' lookup.
        ''' </summary>
        Private _keepRange As Excel.Range

        Public Event OnEndedPutValue() Implements ISpreadsheetIO.OnEndedPutValue
        Public Event OnStartingClearRange() Implements ISpreadsheetIO.OnStartingClearRange
        Public Event OnEndedClearRange() Implements ISpreadsheetIO.OnEndedClearRange

        ''' <summary>
        ''' Callers can check this before using the generic GetValue below, which throws
        ''' NotImplementedException.
        ''' </summary>
        Public Property SupportsGetValueByType As Boolean = False Implements ISpreadsheetIO.SupportsGetValueByType
        Public Event OnStartingPutValue() Implements ISpreadsheetIO.OnStartingPutValue

        ''' <summary>
        ''' Declared WithEvents so that Excel application events can be handled by this class.
        ''' </summary>
        Private WithEvents _currentApplication As Excel.Application
        Private Class RangeLocation
            Public Property RangeName As String
            Public Property Range As Excel.Range
        End Class

        ''' <summary>
        ''' Looks up items by RangeName, so adding a second item with the same name throws
        ''' ArgumentException.
        ''' </summary>
        Private Class RangeCacheList
            Inherits KeyedCollection(Of String, RangeLocation)

            Protected Overrides Function GetKeyForItem(ByVal item As RangeLocation) As String
                Return item.RangeName
            End Function

        End Class

        ''' <summary>The Excel whose workbooks are read and written; the program that makes this sets it.</summary>
        Public Property CurrentApplication As Excel.Application
            Get
                Return _currentApplication
            End Get
            Set(value As Excel.Application)
                _currentApplication = value
            End Set
        End Property

        ''' <summary>
        ''' Turns a sheet right-click into MenuSelected; cancel is left unchanged, so Excel still
        ''' shows its own menu.
        ''' </summary>
        Private Sub SheetBeforeRightClickHandler(ByVal sh As Object, ByVal target As Excel.Range, ByRef cancel As Boolean)
            RaiseEvent MenuSelected()
        End Sub

        ''' <summary>
        ''' Turns a workbook activation into SheetChanged, so listeners can refresh for the new
        ''' active sheet.
        ''' </summary>
        Private Sub WorkBookActivateHandler(ByVal wb As Excel.Workbook)
            RaiseEvent SheetChanged()
        End Sub


        ''' <summary>
        ''' ActiveWorkbook is Nothing when no workbook is open, and then ActiveWrkSheet and the
        ''' members built on it throw.
        ''' </summary>
        Public ReadOnly Property ActiveWrkBook As Excel.Workbook
            Get
                Return _currentApplication.ActiveWorkbook()
            End Get
        End Property

        Public ReadOnly Property ActiveWrkSheet As Excel.Worksheet
            Get
                Return ActiveWrkBook.ActiveSheet
            End Get
        End Property

        ''' <summary>
        ''' Resolves the text through the active sheet's Range, which accepts a defined name or a
        ''' plain address such as "B2" and throws when it cannot resolve either. IsValidRange
        ''' instead consults only the workbook's Names.
        ''' </summary>
        Public Function RangeExistsOnWorkbook(ByVal rangeName As String) As Boolean Implements ISpreadsheetIO.RangeExistsOnWorkbook
            Try
                Dim testRange As Excel.Range = ActiveWrkSheet.Range(rangeName)
            Catch ex As Exception
                Return False
            End Try

            Return True
        End Function
        Public Event SheetChanged() Implements ISpreadsheetIO.SheetChanged
        Public Event MenuSelected() Implements ISpreadsheetIO.MenuSelected

        Public ReadOnly Property SheetName As String Implements ISpreadsheetIO.SheetName
            Get
                Return CStr(ActiveWrkSheet.Name)
            End Get
        End Property

        ''' <summary>
        ''' The copy is written to newFileName while the open workbook keeps its current path and
        ''' stays open.
        ''' </summary>
        Public Sub SaveCopyAs(ByVal newFileName As String) Implements ISpreadsheetIO.SaveCopyAs
            ' Alerts are off so an overwrite prompt cannot block the save; the open workbook keeps
            ' its own file name, and alerts come back even if the save throws.
            CurrentApplication.DisplayAlerts = False
            Try
                ActiveWrkBook.SaveCopyAs(newFileName)
            Finally
                CurrentApplication.DisplayAlerts = True
            End Try
        End Sub

        ''' <summary>
        ''' Returns False instead of throwing when no application is set or no workbook is open,
        ''' because the null access is caught.
        ''' </summary>
        Public Function ValidState() As Boolean Implements ISpreadsheetIO.ValidState
            Try
                Return ActiveWrkSheet IsNot Nothing
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function GetRowCount(ByVal rangeName As String) As Integer Implements ISpreadsheetIO.GetRowCount
            Return GetExcelRange(rangeName).Rows.Count
        End Function

        ''' <summary>
        ''' Looks the name up in the active workbook's Names collection, so an unknown name throws.
        ''' A name that refers to a constant or formula also throws here, because RefersToRange
        ''' needs a cell reference.
        ''' </summary>
        Private Function GetExcelRange(ByVal rangeName As String) As Excel.Range
            _keepRange = ActiveWrkBook.Names.Item(rangeName).RefersToRange
            Return _keepRange
        End Function

        ''' <summary>
        ''' Writes one cell, idx, counted across each row and then down. In a 2-column range, idx 3
        ''' is row 2, column 1. Events are off during the write so Excel's change handlers do not
        ''' react to it.
        ''' </summary>
        Public Sub PutValue(ByVal idx As Integer, ByVal rangeName As String, ByVal stringValue As String) _
            Implements ISpreadsheetIO.PutValue
            CurrentApplication.EnableEvents = False
            Try
                Dim rangeObject As Excel.Range = GetExcelRange(rangeName)
                ' On a protected sheet, a locked target cell is skipped silently; the Finally
                ' still turns events back on after Exit Sub.
                If ActiveWrkSheet.ProtectContents Then
                    If Convert.ToBoolean(rangeObject.Cells(idx).Locked()) Then
                        Exit Sub
                    End If
                End If

                rangeObject.Cells(idx) = stringValue
                rangeObject = Nothing
            Finally
                CurrentApplication.EnableEvents = True
            End Try

        End Sub

        ''' <summary>
        ''' Same path as the string overload, but it passes a Date so that Excel stores a date value
        ''' instead of text.
        ''' </summary>
        Public Sub PutValue(ByVal idx As Integer, ByVal rangeName As String, ByVal dateValue As Date) _
            Implements ISpreadsheetIO.PutValue
            CurrentApplication.EnableEvents = False
            Try
                Dim rangeObject As Excel.Range = GetExcelRange(rangeName)
                If ActiveWrkSheet.ProtectContents Then
                    If Convert.ToBoolean(rangeObject.Cells(idx).Locked()) Then
                        Exit Sub
                    End If
                End If

                rangeObject.Cells(idx) = dateValue
                rangeObject = Nothing
            Finally
                CurrentApplication.EnableEvents = True
            End Try
        End Sub

        ''' <summary>
        ''' Cells(idx) uses the same across-then-down numbering as PutValue. An empty cell gives
        ''' String.Empty, and any other value gives its text with surrounding spaces trimmed.
        ''' </summary>
        Public Function GetValue(ByVal idx As Integer, ByVal rangeName As String) As String Implements ISpreadsheetIO.GetValue
            Dim excelCell As Excel.Range = GetExcelRange(rangeName).Cells(idx)

            If excelCell.Value Is Nothing Then
                Return String.Empty
            End If
            Return excelCell.Value.ToString.Trim
        End Function

        Public Function GetValue(Of T)(ByVal idx As Integer, ByVal rangeName As String) As T Implements ISpreadsheetIO.GetValue
            Throw New NotImplementedException("GetValue (of T)")
        End Function

        Public Function IsFormula(ByVal rangeName As String) As Boolean Implements ISpreadsheetIO.IsFormula
            Dim xlRange As Excel.Range = GetExcelRange(rangeName)
            ' Items run across each row, then down, so items 1 to Cells.Count cover every cell.
            Dim cellCount = xlRange.Cells.Count
            For cnt As Integer = 1 To cellCount
                Dim cellContent = CStr(xlRange.Item(cnt).Formula())
                ' Formula returns the constant's text for a plain value, so only real formulas
                ' start with "="; the first such cell ends the scan with True.
                If (cellContent.Trim <> String.Empty) AndAlso (Left(cellContent, 1) = "=") Then
                    Return True
                End If
            Next
            Return False
        End Function

        Public Sub ClearRange(ByVal rangeName As String) Implements ISpreadsheetIO.ClearRange
            Try
                Dim rangeObject As Excel.Range = GetExcelRange(rangeName)

                If ActiveWrkSheet.ProtectContents Then
                    ' Locked is DBNull when the range mixes locked and unlocked cells; that case
                    ' is treated as locked, and nothing is cleared.
                    If IsDBNull(rangeObject.Locked()) OrElse Convert.ToBoolean(rangeObject.Locked()) Then
                        Exit Sub
                    End If
                End If

                ' HasFormula is DBNull when only some cells hold formulas, so clearing happens
                ' only when no cell in the range holds one.
                If Not IsDBNull(rangeObject.HasFormula) AndAlso Not rangeObject.HasFormula Then
                    RaiseEvent OnStartingClearRange()
                    ' Merged areas are split before ClearContents, so the cells stay unmerged
                    ' after the clear.
                    rangeObject.UnMerge()
                    rangeObject.ClearContents()
                    RaiseEvent OnEndedClearRange()
                End If

                rangeObject = Nothing
            Finally
                CurrentApplication.EnableEvents = True
            End Try
        End Sub

        Public Sub ClearRange(ByVal rangeName As String, ByVal idx As Integer) Implements ISpreadsheetIO.ClearRange
            Try
                Dim xlRange As Excel.Range = GetExcelRange(rangeName)

                ' The lock and formula tests look at the whole named range, not at cell idx alone, so
                ' a range where only some cells hold formulas (HasFormula DBNull) is left as is.
                With xlRange
                    If ActiveWrkSheet.ProtectContents Then
                        If IsDBNull(.Locked()) OrElse Convert.ToBoolean(.Locked()) Then
                            Exit Sub
                        End If
                    End If

                    If Not IsDBNull(.HasFormula) AndAlso Not .HasFormula Then
                        RaiseEvent OnStartingClearRange()
                        ' xlRange(idx) uses the same across-then-down numbering as Cells(idx), so
                        ' only that single cell is emptied.
                        xlRange(idx).ClearContents()
                        RaiseEvent OnEndedClearRange()
                    End If
                End With
            Finally
                CurrentApplication.EnableEvents = True
            End Try
        End Sub

        ''' <summary>
        ''' Application.Names gives the names of the active workbook, including sheet-scoped ones.
        ''' </summary>
        Public Function DefinedNameList() As List(Of String) Implements ISpreadsheetIO.DefinedNameList
            Dim retList As New List(Of String)

            For Each item As Excel.Name In CurrentApplication.Names
                retList.Add(item.Name)
            Next

            Return retList
        End Function

        ''' <summary>
        ''' Returns the active cell's 1-based row within the named range, or -1 when the active cell
        ''' lies outside it or any call fails. For a range starting at row 5 and an active cell on
        ''' row 7, the result is 3.
        ''' </summary>
        Public Function ActiveCellInRange(ByVal rangeName As String) As Integer Implements ISpreadsheetIO.ActiveCellInRange
            Try
                Dim activeCell As Excel.Range = CurrentApplication.ActiveCell
                Dim rngCommon As Excel.Range
                Dim rng As Excel.Range = GetExcelRange(rangeName)

                rngCommon = CType(CurrentApplication.Intersect(rng, activeCell), Excel.Range)
                If Not rngCommon Is Nothing Then Return (activeCell.Row - rng.Row) + 1
            Catch ex As Exception
            End Try

            Return -1
        End Function

        ''' <summary>
        ''' Gives one (first row offset, row count) pair for each selected area that overlaps the
        ''' named range. It returns Nothing when the selection is not a Range, for example a shape,
        ''' or when the name lookup throws.
        ''' </summary>
        Public Function SelectedCellsInRange(ByVal rangeName As String) _
            As List(Of (Integer, Integer)) Implements ISpreadsheetIO.SelectedCellsInRange
            Try
                Dim activeCells As Excel.Range = CType(CurrentApplication.Selection, Excel.Range)
                Dim rng As Excel.Range = GetExcelRange(rangeName)
                Dim retList As List(Of (Integer, Integer)) = New List(Of (Integer, Integer))
                ' An area that does not overlap the range makes Intersect return Nothing, and that
                ' area is skipped.
                For Each area As Object In activeCells.Areas
                    Dim rngCommon As Object = CurrentApplication.Intersect(rng, area)
                    If rngCommon IsNot Nothing AndAlso TypeOf (rngCommon) Is Excel.Range Then
                        ' The offset uses the overlap's first row. For range rows 5 to 10 and area
                        ' rows 3 to 6, this adds (1, 2).
                        Dim rowCount As Integer = (CType(rngCommon, Excel.Range).Row - rng.Row) + 1
                        retList.Add((rowCount, CType(rngCommon, Excel.Range).Rows.Count))
                    End If
                Next
                Return retList
            Catch ex As Exception
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Worksheets lists only worksheets, so chart sheets in the active workbook are not
        ''' included.
        ''' </summary>
        Public Function GetSheetsName() As List(Of String) Implements ISpreadsheetIO.GetSheetsName
            Dim retList As New List(Of String)

            For Each sheet As Excel.Worksheet In CurrentApplication.ActiveWorkbook().Worksheets
                retList.Add(sheet.Name)
            Next

            Return retList
        End Function

        Public Function GetRangeValues(ByVal rangeName As String) As Object(,) Implements ISpreadsheetIO.GetRangeValues
            ' A single-cell range gives a scalar, which is wrapped in a 1-based one-by-one array.
            Dim value As Object = GetExcelRange(rangeName).Value
            If TypeOf value Is Object(,) Then Return CType(value, Object(,))
            ' The 1-based lower bounds make the single-cell result indexable just like the array
            ' Excel returns for a multi-cell range.
            Dim oneCell As Object(,) = CType(Array.CreateInstance(GetType(Object), {1, 1}, {1, 1}), Object(,))
            oneCell(1, 1) = value
            Return oneCell
        End Function

        Public Function IsValidRange(ByVal rangeName As String) As Boolean Implements ISpreadsheetIO.IsValidRange
            Try
                ' The address is asked for only to make a missing name, or a name that is not a
                ' cell reference, throw inside the Try.
                Dim rangeAddress As String = ActiveWrkBook.Names.Item(rangeName).RefersToRange.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)
            Catch exc As Exception
                Return False
            End Try

            Return True
        End Function

        Public Sub DisplayExcelAlert(ByVal value As Boolean) Implements ISpreadsheetIO.DisplayExcelAlert
            CurrentApplication.DisplayAlerts = value
        End Sub

        ''' <summary>
        ''' Any failure, such as having no active cell, is rethrown as ExceleratorException with the
        ''' original error kept as its inner exception.
        ''' </summary>
        Public Function GetActiveRangeValue() As Object Implements ISpreadsheetIO.GetActiveRangeValue
            Try
                Return CurrentApplication.ActiveCell.Value
            Catch exc As Exception
                Throw New ExceleratorException("Cannot get current selected active cell value", exc)
            End Try
        End Function

        Public Function IsActiveSelectionInRange(ByVal rangeName As String) As Boolean _
            Implements ISpreadsheetIO.IsActiveSelectionInRange
            Dim activeCells As Excel.Range = CType(CurrentApplication.Selection, Excel.Range)
            Dim rng As Excel.Range = GetExcelRange(rangeName)

            ' A single-area selection must be one column wide, or this throws. A selection of
            ' several areas is not checked here.
            If activeCells.Areas.Count = 1 AndAlso activeCells.Columns.Count <> 1 Then
                Throw New Exception("Multiple columns selection are not allowed")
            End If

            Dim rngCommon As Object = Nothing
            If activeCells.Areas.Count = 1 Then
                rngCommon = CurrentApplication.Intersect(rng, activeCells)
                If rngCommon IsNot Nothing AndAlso TypeOf (rngCommon) Is Excel.Range Then
                    ' For one area, True only when every selected row lies within the range.
                    ' Selecting rows 3 to 6 against a range on rows 5 to 10 overlaps by 2 rows,
                    ' not 4, so the result is False.
                    Return CType(rngCommon, Excel.Range).Rows.Count = activeCells.Rows.Count
                End If
            ElseIf activeCells.Areas().Count > 1 Then
                For Each areaCells As Object In activeCells.Areas
                    rngCommon = CurrentApplication.Intersect(rng, areaCells)
                    ' With several areas, the loop stops at the first area that misses the range,
                    ' which leaves rngCommon Nothing and so gives False. When every area overlaps,
                    ' the result is True.
                    If rngCommon Is Nothing Then Exit For
                Next
            End If

            Return rngCommon IsNot Nothing
        End Function

        ''' <summary>
        ''' Returns (1-based row offset, value) pairs for the selected cells. It returns Nothing
        ''' when the selection is not inside the range as IsActiveSelectionInRange judges it, or on
        ''' any exception.
        ''' </summary>
        Public Function GetSelectionRangeValues(ByVal rangeName As String, ByVal minSelection As Integer) _
            As List(Of (Integer, Object)) Implements ISpreadsheetIO.GetSelectionRangeValues
            Try
                If Not IsActiveSelectionInRange(rangeName) Then
                    Return Nothing
                End If
                Dim activeCells As Excel.Range = CType(CurrentApplication.Selection, Excel.Range)
                Dim rng As Excel.Range = GetExcelRange(rangeName)
                Dim retList As List(Of (Integer, Object)) = New List(Of (Integer, Object))
                ' minSelection applies only to a single-area selection. A single area with fewer
                ' rows than that adds nothing and gives an empty list.
                If activeCells.Areas.Count = 1 AndAlso activeCells.Rows.Count >= minSelection Then
                    Dim cellobjectarray As Object = activeCells.Value
                    ' A multi-cell area gives a 2-D array, and then each cell is listed with its
                    ' own row offset. A single cell gives a scalar, which is listed only when its
                    ' text is not blank.
                    If TypeOf (cellobjectarray) Is Array AndAlso CType(cellobjectarray, Array).Rank = 2 Then
                        For Each cell As Excel.Range In activeCells.Cells()
                            retList.Add(((cell.Row - rng.Row) + 1, cell.Value))
                        Next
                    ElseIf cellobjectarray IsNot Nothing Then
                        Dim cellstring As String = cellobjectarray.ToString()
                        If Not String.IsNullOrWhiteSpace(cellstring) Then
                            retList.Add(((activeCells.Row - rng.Row) + 1, cellstring))
                        End If
                    End If
                ElseIf activeCells.Areas().Count > 1 Then
                    ' Each area is added as one item, keyed by its first row. The value is that
                    ' area's Value, which is an array when the area has more than one cell.
                    For Each cell As Excel.Range In activeCells.Areas
                        retList.Add(((cell.Row - rng.Row) + 1, cell.Value))
                    Next
                End If

                If activeCells.Columns.Count <> 1 Then
                    ' This exception is caught below, so a selection wider than one column gives
                    ' Nothing instead of an error.
                    Throw New Exception("Multiple columns selection are not allowed")
                End If

                Return retList
            Catch ex As Exception
            End Try

            Return Nothing
        End Function
    End Class
End Namespace
