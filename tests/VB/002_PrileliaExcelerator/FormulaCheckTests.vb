Imports Prilelia.Excelerator.ExcelInterface
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>002's Excel adapter asked whether a named range holds a formula, as the detail ranges
''' are cleared: every cell counts, however many rows and columns the range has.</summary>
Public Class FormulaCheckTests

    <Fact>
    Public Sub AFormulaInTheLastCellOfALongTwoColumnRangeIsFound()
        Dim app As New Excel.Application()
        Dim book = app.Workbooks.Add()
        Dim sheet = CType(book.ActiveSheet, Excel.Worksheet)
        book.Names.Add("OrderLineDTO.NetValue", "=" & sheet.Name & "!$A$1:$B$40000")
        sheet.Range("B40000").Formula = "=A40000*2"
        Dim spreadsheetIO As New ExcelSpreadsheetIO With {.CurrentApplication = app}

        Assert.True(spreadsheetIO.IsFormula("OrderLineDTO.NetValue"))
    End Sub

End Class
