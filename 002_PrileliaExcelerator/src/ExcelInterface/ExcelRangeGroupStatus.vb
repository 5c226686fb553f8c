' Builds the list of metadata-backed properties that have a named range on the active sheet, and
' collects any discontinued properties whose names still appear as ranges. It walks every defined
' name in the workbook, removes the sheet-specific prefix when the name carries it, and looks up
' field metadata under the shortened name. It uses SpreadsheetIO, RangeNames and ExcelMetaData
' from the base class, and it sets the done flag at the end so later calls return at once.
Imports Prilelia.API.Types.MetaData
Imports Prilelia.Excelerator.Exceptions
Imports Prilelia.Excelerator.SpreadsheetInterface
Imports System.Runtime.InteropServices

Namespace Prilelia.Excelerator.ExcelInterface
Public Class ExcelRangeGroupStatus
    Inherits RangeGroupStatusBase

    Public Overrides Sub SetRangesStatus()
        ' Prefix mode is assumed at the start, and the loop switches it off as soon as a known
        ' property is found under a name that lacks this sheet's prefix.
        If IsSetRangesDone Then Exit Sub
        RangeNames.UsingSheetRangeNames = True
        If Not SpreadsheetIO.ValidState Then
            Throw New Exceptions.ExceleratorException("Worksheet object error when checking if ranges exists on sheet.  No active worksheet.  " & vbCrLf & " Is the workbook in Protected View or perhaps are you editing a cell of data?")
        End If

        StatusList.Clear()
        Dim multiTabPrefix As String
        Try
            multiTabPrefix = ExcelRangeNames.MultiTabSheetPrefix(SpreadsheetIO.SheetName)
        Catch comEx As COMException
            ' This COM error code is treated as the sheet being in cell-edit mode and is turned
            ' into a readable exception; other COM errors are rethrown unchanged.
            If comEx.ErrorCode = -2146827284 Then
                Throw New ExceleratorException("Cannot access sheet whilst cell is being edited")
            Else
                Throw
            End If

        Catch ex As Exception
            Throw
        End Try

        _discontinuedPropertiesFound = New List(Of DiscontinuedProperty)
        For Each rangeName As String In SpreadsheetIO.DefinedNameList
            Dim rangeNameSimple As String = rangeName
            Dim prefix As Boolean = False
            If RangeNames.UsingSheetRangeNames Then
                ' InStr returns 1 only when the prefix starts the name. For example, on sheet "My
                ' Sheet" the name "My_Sheet__Price" becomes "Price"; the Replace call removes only
                ' that first occurrence.
                If InStr(rangeNameSimple, multiTabPrefix) = 1 Then
                    rangeNameSimple = Replace(rangeName, multiTabPrefix, Nothing, 1, 1)
                Else
                    ' This flag marks a name that does not carry this sheet's prefix.
                    prefix = True
                End If
            End If
            If SpreadsheetIO.RangeExistsOnWorkbook(rangeName) Then
                Dim meta As MetaData.ExcelMetaDataField = ExcelMetaData.GetForRange(rangeNameSimple)
                If Not meta Is Nothing Then
                    ' After this switch, later names skip prefix stripping and are looked up under
                    ' their full name.
                    If prefix And RangeNames.UsingSheetRangeNames Then
                        RangeNames.UsingSheetRangeNames = False
                    End If
                    Dim mightBeHeader As Boolean = False
                    If meta.ExcelData.CanBeHeader Then
                        ' A header-capable field counts as a possible header only when its range
                        ' is exactly one row high.
                        mightBeHeader = SpreadsheetIO.GetRowCount(rangeName) = 1
                    End If
                    StatusList.Add(New RangeStatus(meta.ExcelData.PropertyName, 0, mightBeHeader))
                Else
                    If ExcelMetaData.DiscontinuedProperties IsNot Nothing Then
                        ' The match ignores case, and only the first matching discontinued entry
                        ' is recorded.
                        Dim found As IEnumerable(Of DiscontinuedProperty) = ExcelMetaData.DiscontinuedProperties.Where(Function(x) x.PropertyName.ToLower = rangeNameSimple.ToLower)
                        If found.Count > 0 Then
                            DiscontinuedPropertiesFound.Add(found(0))
                        End If
                    End If
                End If
            End If
        Next
        InternalIsSetRangesDone = True
    End Sub

End Class
End Namespace
