Imports System.IO
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Designer
Imports Prilelia.Excelerator.ExcelInterface
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>The range designer's calls on 002's Excel adapter, made as the IxleVo add-in's container
''' makes it, on a workbook whose "Sheet1" holds the range OrderDTO.Reference while another sheet is active.</summary>
Public Class RangeDesignerTests

    Private ReadOnly _excel As New Excel.Application()
    Private ReadOnly _designer As ExcelSpreadsheetAPI
    Private ReadOnly _first As Excel.Worksheet

    Public Sub New()
        Dim book = _excel.Workbooks.Add()
        _first = CType(book.ActiveSheet, Excel.Worksheet)
        book.Names.Add("OrderDTO.Reference", "=" & _first.Name & "!$A$2:$A$5")
        ' The number format lets the test see that deleting the range also resets the cells'
        ' formats, to "General".
        _first.Range("A2:A5").NumberFormat = "0.00"
        ' A second sheet is added and activated, so the named range lies on a sheet that is not
        ' the active one.
        CType(book.Worksheets.Add(), Excel.Worksheet).Activate()
        _designer = New ExcelSpreadsheetAPI(_excel) With {.SpreadsheetIO = New ExcelSpreadsheetIO With {.CurrentApplication = _excel}}
    End Sub

    <Fact>
    Public Sub ARangeOnAnotherSheetIsDeletedWithItsFormats()
        Dim settings As New ExtendedRangeAttributes()
        settings.CopyFromDTO(New ExConfiguration().GetDesignerSettings())

        _designer.DeleteRange("OrderDTO.Reference", settings)

        Assert.Equal("General", _first.Range("A3").NumberFormat)
        Assert.Empty(_excel.ActiveWorkbook.Names)
    End Sub

    <Fact>
    Public Sub DefinitionsThatCannotBeWrittenAreReportedNotSaid()
        ' The random folder name is never created, so the file's directory does not exist. The
        ' write fails, and the test expects that failure as the inner exception of the thrown
        ' ExceleratorException.
        Dim file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "ranges.def")

        Dim e = Assert.Throws(Of Prilelia.Excelerator.Exceptions.ExceleratorException)(Sub() _designer.SaveToRangeDefinition(file))

        Assert.IsType(Of DirectoryNotFoundException)(e.InnerException)
    End Sub

End Class
