' Stand-in for the Excel object model (Microsoft.Office.Interop.Excel): the workbook file. It is
' plain UTF-8 text, one record a line, fields separated by tabs (tab, line break and backslash
' in a field are written \t, \n, \r and \\):
'   excel-stand-in-workbook 1
'   sheet   <name>
'   cell    <A1 address>  <s|n|b|d|f>  <text, number, TRUE/FALSE, ISO date or "=formula">
'   format  <A1 address>  <number format>
'   width   <column number>  <width>
'   name    <sheet name for a sheet's name, empty for the workbook's>  <name>  <refers to>
'   prop    <name>  <type number>  <value>
'   active  <sheet name>
' cell, format and width lines belong to the sheet line before them.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Excel

    Friend Module WorkbookFile
        Private Const Header As String = "excel-stand-in-workbook 1"

        Private Function Escape(text As String) As String
            Return text.Replace("\", "\\").Replace(vbTab, "\t").Replace(vbLf, "\n").Replace(vbCr, "\r")
        End Function

        Private Function Unescape(text As String) As String
            Dim sb As New StringBuilder
            For i = 0 To text.Length - 1
                If text(i) = "\"c AndAlso i < text.Length - 1 Then
                    i += 1
                    Select Case text(i)
                        Case "t"c : sb.Append(vbTab)
                        Case "n"c : sb.Append(vbLf)
                        Case "r"c : sb.Append(vbCr)
                        Case Else : sb.Append(text(i))
                    End Select
                Else
                    sb.Append(text(i))
                End If
            Next
            Return sb.ToString()
        End Function

        Private Function Line(ParamArray fields() As String) As String
            Return String.Join(vbTab, fields.Select(AddressOf Escape))
        End Function

        Public Sub Save(book As Workbook, path As String)
            ' Merged areas, conditional formats, validation rules, protection and cell properties
            ' other than NumberFormat are not written, so a reopened workbook lacks them, whereas
            ' Excel's file formats keep them.
            Dim lines As New List(Of String) From {Header}
            For Each sheet In book.SheetList
                lines.Add(Line("sheet", sheet.Name))
                For Each kv In sheet.CellMap.OrderBy(Function(k) k.Key)
                    Dim address = New Area(Worksheet.RowOf(kv.Key), Worksheet.ColumnOf(kv.Key), Worksheet.RowOf(kv.Key), Worksheet.ColumnOf(kv.Key)).ToA1(False, False)
                    Dim cell = kv.Value
                    If cell.Formula IsNot Nothing Then
                        ' Only the formula text is stored, with no calculated result, whereas
                        ' Excel's files also keep the last computed value.
                        lines.Add(Line("cell", address, "f", cell.Formula))
                    ElseIf TypeOf cell.Value Is Double Then
                        lines.Add(Line("cell", address, "n", CDbl(cell.Value).ToString("R", CultureInfo.InvariantCulture)))
                    ElseIf TypeOf cell.Value Is Boolean Then
                        lines.Add(Line("cell", address, "b", If(CBool(cell.Value), "TRUE", "FALSE")))
                    ElseIf TypeOf cell.Value Is Date Then
                        lines.Add(Line("cell", address, "d", CDate(cell.Value).ToString("s", CultureInfo.InvariantCulture)))
                    ElseIf cell.Value IsNot Nothing Then
                        lines.Add(Line("cell", address, "s", CStr(cell.Value)))
                    End If
                    Dim format As Object = Nothing
                    If cell.Props.TryGetValue("NumberFormat", format) Then lines.Add(Line("format", address, CStr(format)))
                Next
                For Each kv In sheet.ColumnWidths.OrderBy(Function(k) k.Key)
                    lines.Add(Line("width", kv.Key.ToString(CultureInfo.InvariantCulture), kv.Value.ToString("R", CultureInfo.InvariantCulture)))
                Next
            Next
            For Each nm In book.NameList
                lines.Add(Line("name", If(nm.Scope?.Name, ""), nm.LocalName, CStr(nm.RefersTo)))
            Next
            For Each prop As DocumentProperty In book.Properties
                Dim value = If(TypeOf prop.Value Is Date, CDate(prop.Value).ToString("s", CultureInfo.InvariantCulture), Convert.ToString(prop.Value, CultureInfo.InvariantCulture))
                lines.Add(Line("prop", prop.Name, CInt(prop.Type).ToString(CultureInfo.InvariantCulture), value))
            Next
            If book.CurrentSheet IsNot Nothing Then lines.Add(Line("active", book.CurrentSheet.Name))
            File.WriteAllLines(path, lines, New UTF8Encoding(False))
        End Sub

        Public Function Load(application As Application, path As String) As Workbook
            Dim lines = File.ReadAllLines(path, Encoding.UTF8)
            ' Files in Excel's own formats, such as xlsx or csv, fail this header check, whereas
            ' Excel opens them.
            If lines.Length = 0 OrElse lines(0) <> Header Then Throw Area.Failed("'" & path & "' is not a workbook file of the Excel stand-in.")
            Dim book As New Workbook(application, path)
            Dim sheet As Worksheet = Nothing
            Dim names As New List(Of String())
            For Each raw In lines.Skip(1)
                If raw.Trim() = "" Then Continue For
                Dim f = raw.Split(ControlChars.Tab).Select(AddressOf Unescape).ToArray()
                Dim a As Area
                Select Case f(0)
                    Case "sheet"
                        sheet = book.AddSheet(f(1), book.SheetList.Count)
                    Case "cell"
                        Area.TryParse(f(1), a)
                        Dim cell = sheet.GetCell(a.R1, a.C1, True)
                        Select Case f(2)
                            Case "f" : cell.Formula = f(3)
                            Case "n" : cell.Value = Double.Parse(f(3), CultureInfo.InvariantCulture)
                            Case "b" : cell.Value = f(3) = "TRUE"
                            Case "d" : cell.Value = Date.Parse(f(3), CultureInfo.InvariantCulture)
                            Case Else : cell.Value = f(3)
                        End Select
                    Case "format"
                        Area.TryParse(f(1), a)
                        sheet.GetCell(a.R1, a.C1, True).Props("NumberFormat") = f(2)
                    Case "width"
                        sheet.ColumnWidths(Integer.Parse(f(1), CultureInfo.InvariantCulture)) = Double.Parse(f(2), CultureInfo.InvariantCulture)
                    Case "name"
                        names.Add(f)
                    Case "prop"
                        Dim kind = CType(Integer.Parse(f(2), CultureInfo.InvariantCulture), MsoDocProperties)
                        Dim value As Object = f(3)
                        If kind = MsoDocProperties.msoPropertyTypeDate Then value = Date.Parse(f(3), CultureInfo.InvariantCulture)
                        If kind = MsoDocProperties.msoPropertyTypeFloat Then value = Double.Parse(f(3), CultureInfo.InvariantCulture)
                        book.Properties.Add(f(1), False, kind, value)
                    Case "active"
                        book.CurrentSheet = book.FindSheet(f(1))
                End Select
            Next
            If book.SheetList.Count = 0 Then book.AddSheet("Sheet1", 0)
            If book.CurrentSheet Is Nothing Then book.CurrentSheet = book.SheetList(0)
            ' Names are read once every sheet exists, so that they can refer to any of them.
            For Each f In names
                Dim scope = If(f(1) = "", Nothing, book.FindSheet(f(1)))
                Dim nm As New Name(book, scope, f(2))
                nm.RefersTo = f(3)
                book.NameList.Add(nm)
            Next
            book.Saved = True
            Return book
        End Function
    End Module
End Namespace
