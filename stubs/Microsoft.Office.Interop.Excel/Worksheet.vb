' Stand-in for the Excel object model (Microsoft.Office.Interop.Excel): a worksheet holding its
' cells (value or formula, and format properties), column widths, merged areas, conditional
' formats, validation rules, protection, selection and active cell.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.CompilerServices

Namespace Microsoft.Office.Interop.Excel

    Friend Class CellData
        Public Value As Object
        Public Formula As String
        Public ReadOnly Props As New Dictionary(Of String, Object)

        Public Function Copy() As CellData
            Dim c As New CellData With {.Value = Value, .Formula = Formula}
            For Each kv In Props
                c.Props(kv.Key) = kv.Value
            Next
            Return c
        End Function
    End Class

    Partial Public Class Worksheet
        Friend Const DefaultColumnWidth As Double = 8.43

        Private _name As String
        Private _password As String
        Friend Workbook As Workbook
        Friend ReadOnly CellMap As New Dictionary(Of Long, CellData)
        Friend ReadOnly ColumnWidths As New Dictionary(Of Integer, Double)
        Friend ReadOnly Merged As New List(Of Area)
        Friend ReadOnly Conditions As New List(Of FormatCondition)
        Friend ReadOnly Rules As New List(Of ValidationRule)
        Friend SelectionAreas As New List(Of Area) From {New Area(1, 1, 1, 1)}
        Friend ActiveRow As Integer = 1, ActiveColumn As Integer = 1

        ''' <summary>Raised with the changed range when cells of this sheet change.</summary>
        Public Event Change(Target As Range)

        Friend Sub New(workbook As Workbook, name As String)
            Me.Workbook = workbook
            _name = name
        End Sub

        Friend Shared Function KeyOf(r As Integer, c As Integer) As Long
            Return CLng(r) * 100000L + c
        End Function

        Friend Shared Function RowOf(key As Long) As Integer
            Return CInt(key \ 100000L)
        End Function

        Friend Shared Function ColumnOf(key As Long) As Integer
            Return CInt(key Mod 100000L)
        End Function

        Public ReadOnly Property Application As Application
            Get
                Return Workbook.Application
            End Get
        End Property

        <Dynamic>
        Public ReadOnly Property Parent As Object
            Get
                Return Workbook
            End Get
        End Property

        ''' <summary>Sheet names are unique, at most 31 characters and free of : \ / ? * [ ].</summary>
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                ' Names that begin or end with an apostrophe pass this check, whereas Excel
                ' rejects them.
                If String.IsNullOrEmpty(value) OrElse value.Length > 31 OrElse value.IndexOfAny(":\/?*[]".ToCharArray()) >= 0 OrElse
                    Workbook.SheetList.Any(Function(s) s IsNot Me AndAlso String.Equals(s.Name, value, StringComparison.OrdinalIgnoreCase)) Then
                    Throw Area.Failed("You typed an invalid name for a sheet or chart.")
                End If
                _name = value
            End Set
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return Workbook.SheetList.IndexOf(Me) + 1
            End Get
        End Property

        Public ReadOnly Property Names As Names
            Get
                Return New Names(Workbook, Me)
            End Get
        End Property

        ''' <summary>A range by A1 address ("B2", "$A$1:$A$10", "A1,C3"), by defined name, or
        ''' between two cells.</summary>
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                Dim first = If(TypeOf Cell1 Is Range, CType(Cell1, Range), Resolve(CStr(Cell1)))
                If first.Sheet IsNot Me Then Throw Area.Failed("Method 'Range' of object '_Worksheet' failed")
                If Global.Microsoft.Office.Interop.Excel.Range.IsMissing(Cell2) Then Return first
                Dim second = If(TypeOf Cell2 Is Range, CType(Cell2, Range), Resolve(CStr(Cell2)))
                Dim all = first.AreaList.Concat(second.AreaList).ToList()
                Return New Range(Me, {New Area(all.Min(Function(a) a.R1), all.Min(Function(a) a.C1), all.Max(Function(a) a.R2), all.Max(Function(a) a.C2))})
            End Get
        End Property

        ''' <summary>C#'s form sheet.Range["A1"].</summary>
        Public ReadOnly Property Range As RangeAccessor
            Get
                Return New RangeAccessor(Function(a, b) Range(a, b))
            End Get
        End Property

        Friend Function Resolve(text As String) As Range
            Dim areas As New List(Of Area)
            For Each part In Area.SplitList(text)
                Dim sheetName As String = Nothing, reference As String = Nothing, a As Area
                Area.SplitSheet(part, sheetName, reference)
                If sheetName IsNot Nothing AndAlso Not String.Equals(sheetName, _name, StringComparison.OrdinalIgnoreCase) Then
                    Throw Area.Failed("Method 'Range' of object '_Worksheet' failed")
                End If
                If Area.TryParse(reference, a) Then
                    areas.Add(a)
                    Continue For
                End If
                Dim named = Workbook.NameList.FirstOrDefault(Function(n) n.Scope Is Me AndAlso String.Equals(n.LocalName, reference, StringComparison.OrdinalIgnoreCase))
                If named Is Nothing Then named = Workbook.NameList.FirstOrDefault(Function(n) n.Scope Is Nothing AndAlso String.Equals(n.LocalName, reference, StringComparison.OrdinalIgnoreCase))
                If named Is Nothing Then Throw Area.Failed("Method 'Range' of object '_Worksheet' failed")
                Dim target = named.RefersToRange
                If target.Sheet IsNot Me Then Throw Area.Failed("Method 'Range' of object '_Worksheet' failed")
                areas.AddRange(target.AreaList)
            Next
            Return New Range(Me, areas)
        End Function

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, {New Area(1, 1, Area.MaxRow, Area.MaxColumn)})
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Me, {New Area(1, 1, Area.MaxRow, Area.MaxColumn)}, RangeKind.Rows)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Me, {New Area(1, 1, Area.MaxRow, Area.MaxColumn)}, RangeKind.Columns)
            End Get
        End Property

        ''' <summary>From A1 to the last row and column holding a value or format.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                If CellMap.Count = 0 Then Return New Range(Me, 1, 1)
                Return New Range(Me, {New Area(CellMap.Keys.Min(Function(k) RowOf(k)), CellMap.Keys.Min(Function(k) ColumnOf(k)),
                                               CellMap.Keys.Max(Function(k) RowOf(k)), CellMap.Keys.Max(Function(k) ColumnOf(k)))})
            End Get
        End Property

        Public ReadOnly Property StandardWidth As Double
            Get
                Return DefaultColumnWidth
            End Get
        End Property

        Public ReadOnly Property ProtectContents As Boolean

        Public Sub Protect(Optional Password As Object = Nothing, Optional DrawingObjects As Object = Nothing, Optional Contents As Object = Nothing, Optional Scenarios As Object = Nothing, Optional UserInterfaceOnly As Object = Nothing)
            ' UserInterfaceOnly, DrawingObjects and Scenarios are ignored, whereas in Excel
            ' UserInterfaceOnly True leaves macros free to change locked cells.
            _ProtectContents = Global.Microsoft.Office.Interop.Excel.Range.IsMissing(Contents) OrElse CBool(Contents)
            _password = If(Global.Microsoft.Office.Interop.Excel.Range.IsMissing(Password), Nothing, CStr(Password))
        End Sub

        Public Sub Unprotect(Optional Password As Object = Nothing)
            If _password IsNot Nothing AndAlso Not String.Equals(_password, If(Global.Microsoft.Office.Interop.Excel.Range.IsMissing(Password), Nothing, CStr(Password))) Then
                Throw Area.Failed("The password you supplied is not correct.")
            End If
            _ProtectContents = False
            _password = Nothing
        End Sub

        Public Sub Activate()
            Workbook.ActivateSheet(Me)
        End Sub

        ''' <summary>
        ''' Replace is ignored, whereas in Excel False adds the sheet to the current selection of
        ''' sheets instead of replacing it.
        ''' </summary>
        Public Sub [Select](Optional Replace As Object = Nothing)
            Workbook.ActivateSheet(Me)
        End Sub

        ''' <summary>Removes the sheet; names that referred to it then refer to #REF!.</summary>
        Public Function Delete() As Object
            Workbook.RemoveSheet(Me)
            Return True
        End Function

        ''' <summary>Copies the sheet (cells, formats, names) before or after a sheet; the copy
        ''' becomes the active sheet.</summary>
        Public Sub Copy(Optional Before As Object = Nothing, Optional After As Object = Nothing)
            Workbook.CopySheet(Me, TryCast(Before, Worksheet), TryCast(After, Worksheet))
        End Sub

        ''' <summary>Writes the used range as text, one row a line, cells separated by tabs (no
        ''' PDF renderer is available).</summary>
        Public Sub ExportAsFixedFormat(Type As XlFixedFormatType, Optional Filename As Object = Nothing, Optional Quality As Object = Nothing, Optional IncludeDocProperties As Object = Nothing, Optional IgnorePrintAreas As Object = Nothing, Optional From As Object = Nothing, Optional [To] As Object = Nothing, Optional OpenAfterPublish As Object = Nothing, Optional FixedFormatExtClassPtr As Object = Nothing)
            Dim used = UsedRange.AreaList(0)
            Dim lines = Enumerable.Range(used.R1, used.Rows).Select(Function(r) String.Join(vbTab, Enumerable.Range(used.C1, used.Columns).Select(Function(c) CStr(DisplayText(r, c)))))
            File.WriteAllLines(CStr(Filename), lines)
        End Sub

        ' ---- cell storage ----

        Friend Function GetCell(r As Integer, c As Integer, Optional create As Boolean = False) As CellData
            Dim cell As CellData = Nothing
            If Not CellMap.TryGetValue(KeyOf(r, c), cell) AndAlso create Then
                cell = New CellData()
                CellMap(KeyOf(r, c)) = cell
            End If
            Return cell
        End Function

        Friend Sub Prune(r As Integer, c As Integer)
            Dim cell = GetCell(r, c)
            If cell IsNot Nothing AndAlso cell.Value Is Nothing AndAlso cell.Formula Is Nothing AndAlso cell.Props.Count = 0 Then CellMap.Remove(KeyOf(r, c))
        End Sub

        Friend Function GetColumnWidth(c As Integer) As Double
            Dim w As Double
            Return If(ColumnWidths.TryGetValue(c, w), w, DefaultColumnWidth)
        End Function

        Friend Function GetValue(r As Integer, c As Integer) As Object
            Dim cell = GetCell(r, c)
            If cell Is Nothing Then Return Nothing
            ' For a formula cell this gives the formula text, whereas Excel's Value gives the
            ' calculated result.
            Return If(cell.Formula, cell.Value)
        End Function

        Friend Function GetFormula(r As Integer, c As Integer) As String
            Dim cell = GetCell(r, c)
            If cell Is Nothing Then Return ""
            If cell.Formula IsNot Nothing Then Return cell.Formula
            If TypeOf cell.Value Is Double Then Return CDbl(cell.Value).ToString("R", CultureInfo.InvariantCulture)
            If TypeOf cell.Value Is Date Then Return CDate(cell.Value).ToString("M/d/yyyy", CultureInfo.InvariantCulture)
            If TypeOf cell.Value Is Boolean Then Return If(CBool(cell.Value), "TRUE", "FALSE")
            Return If(cell.Value Is Nothing, "", CStr(cell.Value))
        End Function

        Friend Function IsEmptyInput(value As Object) As Boolean
            Return value Is Nothing OrElse (TypeOf value Is String AndAlso CStr(value) = "")
        End Function

        ''' <summary>Stores a value as Excel does when it is entered: numbers become Double, text is
        ''' read as a number, TRUE/FALSE or date unless the cell is formatted as text ("@"), text
        ''' starting with "=" is a formula and a leading apostrophe keeps text as text.</summary>
        Friend Sub SetInput(r As Integer, c As Integer, value As Object)
            If IsEmptyInput(value) Then
                Dim existing = GetCell(r, c)
                If existing IsNot Nothing Then existing.Value = Nothing : existing.Formula = Nothing : Prune(r, c)
                Return
            End If
            Dim cell = GetCell(r, c, True)
            cell.Formula = Nothing
            Dim format As Object = Nothing
            cell.Props.TryGetValue("NumberFormat", format)
            Select Case True
                Case TypeOf value Is String
                    Dim text = CStr(value), d As Double, b As Boolean, dt As Date
                    If format IsNot Nothing AndAlso CStr(format) = "@" Then
                        cell.Value = text
                    ElseIf text.StartsWith("'") Then
                        cell.Value = text.Substring(1)
                    ElseIf text.Length > 1 AndAlso text.StartsWith("=") Then
                        cell.Value = Nothing : cell.Formula = text
                    ElseIf Double.TryParse(text, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture, d) Then
                        cell.Value = d
                    ElseIf Boolean.TryParse(text, b) Then
                        cell.Value = b
                    ElseIf text.IndexOfAny("/-".ToCharArray()) > 0 AndAlso Date.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, dt) Then
                        cell.Value = dt
                    Else
                        cell.Value = text
                    End If
                Case TypeOf value Is Date, TypeOf value Is Boolean, TypeOf value Is Double
                    cell.Value = value
                Case TypeOf value Is Byte, TypeOf value Is Short, TypeOf value Is Integer, TypeOf value Is Long, TypeOf value Is Single, TypeOf value Is Decimal
                    cell.Value = Convert.ToDouble(value)
                Case TypeOf value Is [Enum]
                    cell.Value = Convert.ToDouble(value)
                Case Else
                    cell.Value = value.ToString()
            End Select
        End Sub

        Friend Sub ClearValues(a As Area)
            For Each key In KeysIn(a)
                Dim cell = CellMap(key)
                cell.Value = Nothing : cell.Formula = Nothing
                Prune(RowOf(key), ColumnOf(key))
            Next
        End Sub

        Friend Sub ClearCells(a As Area)
            For Each key In KeysIn(a)
                CellMap.Remove(key)
            Next
        End Sub

        Private Function KeysIn(a As Area) As List(Of Long)
            Return CellMap.Keys.Where(Function(k) a.Contains(RowOf(k), ColumnOf(k))).ToList()
        End Function

        ''' <summary>Fails for locked cells while the sheet is protected.</summary>
        Friend Sub CheckEditable(target As Range)
            If ProtectContents AndAlso Not Object.Equals(target.Locked, False) Then
                Throw Area.Failed("The cell or chart you're trying to change is on a protected sheet.")
            End If
        End Sub

        ''' <summary>The value as Excel shows it under the cell's number format.</summary>
        Friend Function DisplayText(r As Integer, c As Integer) As String
            Dim cell = GetCell(r, c)
            If cell Is Nothing Then Return ""
            ' A formula cell shows its formula text here, whereas Excel shows the calculated
            ' result.
            If cell.Formula IsNot Nothing Then Return cell.Formula
            Dim format As Object = Nothing
            cell.Props.TryGetValue("NumberFormat", format)
            Return FormatValue(cell.Value, If(format Is Nothing, "General", CStr(format)))
        End Function

        Friend Shared Function FormatValue(value As Object, format As String) As String
            If value Is Nothing Then Return ""
            If TypeOf value Is Boolean Then Return If(CBool(value), "TRUE", "FALSE")
            Dim isDateFormat = format <> "General" AndAlso format <> "@" AndAlso format.IndexOfAny("dmy".ToCharArray()) >= 0
            If TypeOf value Is Date OrElse (TypeOf value Is Double AndAlso isDateFormat) Then
                Dim d = If(TypeOf value Is Date, CDate(value), Date.FromOADate(CDbl(value)))
                If Not isDateFormat Then Return d.ToString("d", CultureInfo.CurrentCulture)
                ' Every lowercase m becomes the month specifier, so a format such as "h:mm" shows
                ' the month where Excel shows minutes, since Excel reads m after h or before s as
                ' minutes.
                Return d.ToString(format.Replace("m", "M").Replace("/", "\/"), CultureInfo.CurrentCulture)
            End If
            If TypeOf value Is Double Then
                If format = "General" OrElse format = "@" Then Return CDbl(value).ToString("G10", CultureInfo.CurrentCulture)
                Dim netFormat = Text.RegularExpressions.Regex.Replace(format, "_.", " ")
                Return CDbl(value).ToString(netFormat, CultureInfo.CurrentCulture)
            End If
            Return CStr(value)
        End Function

        ' ---- selection and user input (the host's part) ----

        Friend Sub SetSelection(areas As IEnumerable(Of Area), activeRow As Integer, activeColumn As Integer, Optional raise As Boolean = True)
            SelectionAreas = areas.ToList()
            Me.ActiveRow = activeRow
            Me.ActiveColumn = activeColumn
            If raise Then Application.OnSheetSelectionChange(Me, New Range(Me, SelectionAreas))
        End Sub

        ''' <summary>Host hook: text the user typed into a cell. The cell's validation rule is
        ''' applied first; the message of a rejected entry is returned and the cell is left as it
        ''' was. Nothing means the entry was stored.</summary>
        Public Function TypeIntoCell(row As Integer, column As Integer, text As String) As String
            Dim target As New Range(Me, row, column)
            Dim rule = Rules.FirstOrDefault(Function(v) v.Areas.Any(Function(a) a.Contains(row, column)))
            If rule IsNot Nothing AndAlso rule.ShowError AndAlso Not rule.Accepts(text) Then
                Return If(String.IsNullOrEmpty(rule.ErrorMessage), "The value you entered is not valid.", rule.ErrorMessage)
            End If
            target.Value = text
            Return Nothing
        End Function

        Friend Sub RaiseChange(target As Range)
            RaiseEvent Change(target)
        End Sub
    End Class
End Namespace
