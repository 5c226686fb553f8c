' Turns property names into workbook range names. When UsingSheetRangeNames is set, it prefixes
' them with a cleaned-up form of the active sheet's name, so each tab can hold its own copy of a
' range. The FullRangeName overloads funnel into one another: a PropertyName resolves to its
' metadata field, then to that field's RangeName, then to the prefixed or plain string. The shared
' prefix helpers are also used to strip prefixes when ranges are scanned.
Imports Prilelia.Excelerator.Exceptions
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.MetaData

Namespace Prilelia.Excelerator.ExcelInterface
Public Class ExcelRangeNames
    Implements IExcelRangeNames


    Public Sub New()
        ' Prefixed names are the default; a range scan can turn this off when it finds names
        ' without a prefix.
        UsingSheetRangeNames = True
    End Sub

    Public Property ExcelMetaData As ExcelMetaData

    Public Property SpreadsheetIO As ISpreadsheetIO

    Public Property UseSheetRangeNames As Boolean Implements IExcelRangeNames.UseSheetRangeNames

    Public Property UsingSheetRangeNames As Boolean Implements IExcelRangeNames.UsingSheetRangeNames

    Public Function FullRangeName(ByVal propertyName As PropertyName) As String Implements IRangeNames.FullRangeName
        Dim metaField As ExcelMetaDataField = ExcelMetaData(propertyName.FullName())
        Return FullRangeName(metaField)
    End Function

    Public Function FullRangeName(ByVal exMeta As ExcelMetaDataField) As String Implements IRangeNames.FullRangeName
        Return FullRangeName(exMeta.RangeName)
    End Function

    Public Function FullRangeName(ByVal partialName As String) As String Implements IRangeNames.FullRangeName
        Dim result As String
        ' This reads the backing field directly, which holds the same value as
        ' UsingSheetRangeNames.
        If _UsingSheetRangeNames Then
            result = RangeNameMultiTab(SpreadsheetIO.SheetName, partialName)
        Else
            result = partialName
        End If
        Return result
    End Function

    Public Shared Function RangeNameMultiTab(ByVal thisSheetName As String, ByVal rngName As String) As String
        Return MultiTabSheetPrefix(thisSheetName) & rngName
    End Function

    Public Shared Function MultiTabSheetPrefix(ByVal thisSheetName As String) As String
        ' For example, sheet "Q1 Sales" gives the prefix "Q1_Sales__".
        Return CorrectedSheetName(thisSheetName) & "__"
    End Function

    Public Shared Function CorrectedSheetName(ByVal thisSheetName As String) As String
        Dim workingSheetName As String
        ' Spaces, hyphens and ampersands become underscores. For example, "3-Way & More" becomes
        ' "3_Way___More" and then "_3_Way___More" because it starts with a digit. An empty sheet
        ' name makes Substring throw.
        workingSheetName = thisSheetName.Replace(" ", "_")
        workingSheetName = workingSheetName.Replace("-", "_")
        workingSheetName = workingSheetName.Replace("&", "_")
        Dim firstLetter As String = workingSheetName.Substring(0, 1)
        If firstLetter >= "0" And firstLetter <= "9" Then
            workingSheetName = "_" & workingSheetName
        End If
        Return workingSheetName
    End Function


End Class
End Namespace
