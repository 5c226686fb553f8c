' Stand-in for the Excel object model (Microsoft.Office.Interop.Excel): a range of cells on one
' worksheet, made of one or more rectangular areas. Values, formulas and formats are read from and
' written to the worksheet's cells; indexes and offsets work as in Excel (1-based, relative to the
' first area's top-left cell, and allowed to reach outside the range).
Imports System.Dynamic
Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace Microsoft.Office.Interop.Excel

    Friend Enum RangeKind
        Cells
        Rows
        Columns
    End Enum

    Partial Public Class Range
        Inherits DynamicObject
        Implements IEnumerable

        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly AreaList As List(Of Area)
        Friend ReadOnly Kind As RangeKind

        Friend Sub New(sheet As Worksheet, areas As IEnumerable(Of Area), Optional kind As RangeKind = RangeKind.Cells)
            Me.Sheet = sheet
            AreaList = areas.ToList()
            Me.Kind = kind
        End Sub

        Friend Sub New(sheet As Worksheet, r As Integer, c As Integer)
            Me.New(sheet, {New Area(r, c, r, c)})
        End Sub

        Friend Shared Function IsMissing(value As Object) As Boolean
            Return value Is Nothing OrElse TypeOf value Is Missing
        End Function

        Private ReadOnly Property First As Area
            Get
                Return AreaList(0)
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return Sheet.Application
            End Get
        End Property

        <Dynamic>
        Public ReadOnly Property Parent As Object
            Get
                Return Sheet
            End Get
        End Property

        Public ReadOnly Property Worksheet As Worksheet
            Get
                Return Sheet
            End Get
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return First.R1
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return First.C1
            End Get
        End Property

        ''' <summary>Cells in all areas; for Rows or Columns, the rows or columns of the first
        ''' area.</summary>
        Public ReadOnly Property Count As Integer
            Get
                Select Case Kind
                    Case RangeKind.Rows : Return First.Rows
                    Case RangeKind.Columns : Return First.Columns
                    ' Counts above Integer.MaxValue are capped here. Excel instead raises an
                    ' overflow error for a range that large, such as a whole sheet, and offers
                    ' CountLarge for that case.
                    Case Else : Return CInt(Math.Min(AreaList.Sum(Function(a) a.Size), Integer.MaxValue))
                End Select
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Sheet, AreaList, RangeKind.Rows)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Sheet, AreaList, RangeKind.Columns)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Sheet, AreaList)
            End Get
        End Property

        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(Sheet, AreaList.Select(Function(a) New Area(a.R1, 1, a.R2, Area.MaxColumn)))
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Sheet, AreaList.Select(Function(a) New Area(1, a.C1, Area.MaxRow, a.C2)))
            End Get
        End Property

        Public ReadOnly Property Areas As Areas
            Get
                Return New Areas(Me)
            End Get
        End Property

        ''' <summary>Item(n) is the nth cell (across, then down), or the nth row or column of a
        ''' Rows or Columns range; Item(r, c) is the cell r rows and c columns from the top-left
        ''' cell, counting from 1.</summary>
        <Dynamic>
        Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Get
                Return CellAt(RowIndex, ColumnIndex)
            End Get
            Set(value As Object)
                CellAt(RowIndex, ColumnIndex).Value = value
            End Set
        End Property

        Private Function CellAt(rowIndex As Object, columnIndex As Object) As Range
            Dim a = First, k = CInt(rowIndex)
            If IsMissing(columnIndex) Then
                Select Case Kind
                    Case RangeKind.Rows : Return New Range(Sheet, {New Area(a.R1 + k - 1, a.C1, a.R1 + k - 1, a.C2)})
                    Case RangeKind.Columns : Return New Range(Sheet, {New Area(a.R1, a.C1 + k - 1, a.R2, a.C1 + k - 1)})
                End Select
                Dim w = a.Columns
                Return New Range(Sheet, a.R1 + CInt(Math.Floor((k - 1) / w)), a.C1 + (((k - 1) Mod w) + w) Mod w)
            End If
            Return New Range(Sheet, a.R1 + k - 1, a.C1 + CInt(columnIndex) - 1)
        End Function

        ''' <summary>One cell's value, or a 1-based two-dimensional array for the first area of a
        ''' larger range. Setting it converts text as typed input and raises SheetChange.</summary>
        Public Property Value As Object
            Get
                Dim a = First
                If a.Size = 1 Then Return Sheet.GetValue(a.R1, a.C1)
                Dim values = Array.CreateInstance(GetType(Object), {a.Rows, a.Columns}, {1, 1})
                For r = a.R1 To a.R2
                    For c = a.C1 To a.C2
                        values.SetValue(Sheet.GetValue(r, c), r - a.R1 + 1, c - a.C1 + 1)
                    Next
                Next
                Return values
            End Get
            Set(value As Object)
                Sheet.CheckEditable(Me)
                If TypeOf value Is Range Then value = CType(value, Range).Value
                Dim values = TryCast(value, Array)
                For Each a In AreaList
                    If values IsNot Nothing AndAlso values.Rank = 2 Then
                        ' When the array is smaller than the area, the extra cells are left
                        ' unchanged in this stub, unlike Excel, which fills them with #N/A. This
                        ' holds for one-dimensional arrays as well.
                        For r = 0 To Math.Min(a.Rows, values.GetLength(0)) - 1
                            For c = 0 To Math.Min(a.Columns, values.GetLength(1)) - 1
                                Sheet.SetInput(a.R1 + r, a.C1 + c, values.GetValue(values.GetLowerBound(0) + r, values.GetLowerBound(1) + c))
                            Next
                        Next
                    ElseIf values IsNot Nothing AndAlso values.Rank = 1 Then
                        For c = 0 To Math.Min(a.Columns, values.Length) - 1
                            For r = a.R1 To a.R2
                                Sheet.SetInput(r, a.C1 + c, values.GetValue(values.GetLowerBound(0) + c))
                            Next
                        Next
                    ElseIf Sheet.IsEmptyInput(value) Then
                        Sheet.ClearValues(a)
                    Else
                        For Each p In Positions(a)
                            Sheet.SetInput(p.Item1, p.Item2, value)
                        Next
                    End If
                Next
                Application.OnSheetChange(Sheet, Me)
            End Set
        End Property

        ''' <summary>The formula of one cell ("=..."), or its constant as text; an array for a larger
        ''' range. Formulas are kept, not calculated.</summary>
        <Dynamic>
        Public Property Formula As Object
            Get
                Dim a = First
                If a.Size = 1 Then Return Sheet.GetFormula(a.R1, a.C1)
                Dim values = Array.CreateInstance(GetType(Object), {a.Rows, a.Columns}, {1, 1})
                For r = a.R1 To a.R2
                    For c = a.C1 To a.C2
                        values.SetValue(Sheet.GetFormula(r, c), r - a.R1 + 1, c - a.C1 + 1)
                    Next
                Next
                Return values
            End Get
            Set(value As Object)
                Me.Value = value
            End Set
        End Property

        ''' <summary>True when every cell holds a formula, False when none does, DBNull when
        ''' mixed.</summary>
        <Dynamic>
        Public ReadOnly Property HasFormula As Object
            Get
                Return Common(Function(cell) cell IsNot Nothing AndAlso cell.Formula IsNot Nothing)
            End Get
        End Property

        ''' <summary>The cell's value as displayed under its number format.</summary>
        <Dynamic>
        Public ReadOnly Property Text As Object
            Get
                ' Only the first cell is read here. For a multi-cell range Excel returns Null when
                ' the cells display different text.
                Return Sheet.DisplayText(First.R1, First.C1)
            End Get
        End Property

        Public ReadOnly Property Address(Optional RowAbsolute As Object = True, Optional ColumnAbsolute As Object = True, Optional ReferenceStyle As XlReferenceStyle = XlReferenceStyle.xlA1, Optional External As Object = False, Optional RelativeTo As Object = Nothing) As String
            Get
                Dim rowAbs = IsMissing(RowAbsolute) OrElse CBool(RowAbsolute)
                Dim colAbs = IsMissing(ColumnAbsolute) OrElse CBool(ColumnAbsolute)
                Dim prefix = If(Not IsMissing(External) AndAlso CBool(External), "[" & Sheet.Workbook.Name & "]" & Area.SheetPrefix(Sheet.Name) & "!", "")
                If ReferenceStyle = XlReferenceStyle.xlR1C1 Then
                    ' R1C1 addresses are always absolute here: RowAbsolute, ColumnAbsolute and
                    ' RelativeTo are ignored. Excel gives bracketed relative offsets such as
                    ' R[1]C[-1] when those arguments ask for them.
                    Return String.Join(",", AreaList.Select(Function(a) prefix & If(a.Size = 1, $"R{a.R1}C{a.C1}", $"R{a.R1}C{a.C1}:R{a.R2}C{a.C2}")))
                End If
                Return String.Join(",", AreaList.Select(Function(a) prefix & a.ToA1(rowAbs, colAbs)))
            End Get
        End Property

        Public ReadOnly Property Offset(RowOffset As Object, Optional ColumnOffset As Object = Nothing) As Range
            Get
                Dim dr = If(IsMissing(RowOffset), 0, CInt(RowOffset)), dc = If(IsMissing(ColumnOffset), 0, CInt(ColumnOffset))
                Return New Range(Sheet, AreaList.Select(Function(a) New Area(a.R1 + dr, a.C1 + dc, a.R2 + dr, a.C2 + dc)))
            End Get
        End Property

        ''' <summary>C#'s form range.Offset[rows, columns].</summary>
        Public ReadOnly Property Offset As RangeAccessor
            Get
                Return New RangeAccessor(Function(a, b) Offset(a, b))
            End Get
        End Property

        Public ReadOnly Property Resize(RowSize As Object, Optional ColumnSize As Object = Nothing) As Range
            Get
                Dim a = First
                Dim rows = If(IsMissing(RowSize), a.Rows, CInt(RowSize)), cols = If(IsMissing(ColumnSize), a.Columns, CInt(ColumnSize))
                If rows < 1 OrElse cols < 1 Then Throw Area.Failed("Application-defined or object-defined error")
                Return New Range(Sheet, {New Area(a.R1, a.C1, a.R1 + rows - 1, a.C1 + cols - 1)})
            End Get
        End Property

        ''' <summary>C#'s form range.Resize[rows, columns].</summary>
        Public ReadOnly Property Resize As RangeAccessor
            Get
                Return New RangeAccessor(Function(a, b) Resize(a, b))
            End Get
        End Property

        ''' <summary>The defined name that refers to exactly this range; setting it defines a
        ''' workbook-level name for the range.</summary>
        <Dynamic>
        Public Property Name As Object
            Get
                Dim found = Sheet.Workbook.NameList.FirstOrDefault(Function(n) n.RefersToSame(Me))
                If found Is Nothing Then Throw Area.Failed("No name refers to this range.")
                Return found
            End Get
            Set(value As Object)
                Sheet.Workbook.Names.Add(CStr(value), Me)
            End Set
        End Property

        ''' <summary>Selects the range on the active sheet; its first cell becomes the active
        ''' cell.</summary>
        Public Function [Select]() As Object
            If Sheet.Application.ActiveSheet IsNot Sheet Then Throw Area.Failed("Select method of Range class failed")
            Sheet.SetSelection(AreaList, First.R1, First.C1)
            Return True
        End Function

        ''' <summary>Makes the cell active, keeping the selection when the cell lies inside it.</summary>
        Public Function Activate() As Object
            If Sheet.Application.ActiveSheet Is Sheet AndAlso Sheet.SelectionAreas.Any(Function(a) a.Contains(First.R1, First.C1)) Then
                Sheet.SetSelection(Sheet.SelectionAreas, First.R1, First.C1, False)
                Return True
            End If
            Return [Select]()
        End Function

        Public Function ClearContents() As Object
            Sheet.CheckEditable(Me)
            For Each a In AreaList
                Sheet.ClearValues(a)
            Next
            Application.OnSheetChange(Sheet, Me)
            Return True
        End Function

        ''' <summary>Clears values and formats.</summary>
        Public Function Clear() As Object
            Sheet.CheckEditable(Me)
            For Each a In AreaList
                Sheet.ClearCells(a)
            Next
            Application.OnSheetChange(Sheet, Me)
            Return True
        End Function

        <Dynamic>
        Public Property NumberFormat As Object
            Get
                Return CommonProp("NumberFormat", "General")
            End Get
            Set(value As Object)
                SetProp("NumberFormat", If(value Is Nothing OrElse CStr(value) = "", "General", CStr(value)))
            End Set
        End Property

        <Dynamic>
        Public Property HorizontalAlignment As Object
            Get
                Return CommonProp("HorizontalAlignment", CInt(XlHAlign.xlHAlignGeneral))
            End Get
            Set(value As Object)
                SetProp("HorizontalAlignment", CInt(value))
            End Set
        End Property

        <Dynamic>
        Public Property WrapText As Object
            Get
                Return CommonProp("WrapText", False)
            End Get
            Set(value As Object)
                SetProp("WrapText", CBool(value))
            End Set
        End Property

        ''' <summary>Locked cells cannot be changed while the sheet is protected; every cell starts
        ''' locked.</summary>
        <Dynamic>
        Public Property Locked As Object
            Get
                Return CommonProp("Locked", True)
            End Get
            Set(value As Object)
                SetProp("Locked", CBool(value))
            End Set
        End Property

        <Dynamic>
        Public Property ColumnWidth As Object
            Get
                Dim widths = AreaList.SelectMany(Function(a) Enumerable.Range(a.C1, a.Columns)).Select(Function(c) Sheet.GetColumnWidth(c)).Distinct().ToList()
                Return If(widths.Count = 1, CObj(widths(0)), DBNull.Value)
            End Get
            Set(value As Object)
                For Each a In AreaList
                    For c = a.C1 To a.C2
                        Sheet.ColumnWidths(c) = CDbl(value)
                    Next
                Next
            End Set
        End Property

        ''' <summary>Sets each column's width to fit its longest displayed text.</summary>
        Public Function AutoFit() As Object
            ' The width here is the character count of the longest displayed text plus one,
            ' ignoring fonts, while Excel measures the rendered text. Kind is not checked here
            ' either, whereas Excel fails when AutoFit is called on a plain cell range rather than
            ' on Rows or Columns.
            For Each a In AreaList
                For c = a.C1 To a.C2
                    Dim col = c
                    Dim longest = Sheet.CellMap.Where(Function(kv) Worksheet.ColumnOf(kv.Key) = col).
                        Select(Function(kv) CStr(Sheet.DisplayText(Worksheet.RowOf(kv.Key), col)).Length).DefaultIfEmpty(0).Max()
                    If longest = 0 Then Sheet.ColumnWidths.Remove(c) Else Sheet.ColumnWidths(c) = longest + 1
                Next
            Next
            Return True
        End Function

        <Dynamic>
        Public Property MergeCells As Object
            Get
                Return CommonPosition(Function(r, c) Sheet.Merged.Any(Function(m) m.Contains(r, c)))
            End Get
            Set(value As Object)
                If CBool(value) Then Merge() Else UnMerge()
            End Set
        End Property

        Public ReadOnly Property MergeArea As Range
            Get
                For Each m In Sheet.Merged
                    If m.Contains(First.R1, First.C1) Then Return New Range(Sheet, {m})
                Next
                Return New Range(Sheet, First.R1, First.C1)
            End Get
        End Property

        ''' <summary>
        ''' Across is ignored in this stub, and each area becomes one merged block. Excel, given
        ''' Across True, merges each row of the range separately.
        ''' </summary>
        Public Sub Merge(Optional Across As Object = Nothing)
            UnMerge()
            Sheet.Merged.AddRange(AreaList)
        End Sub

        Public Sub UnMerge()
            Dim overlap As Area
            Sheet.Merged.RemoveAll(Function(m) AreaList.Any(Function(a) a.Overlap(m, overlap)))
        End Sub

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Me)
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        Public ReadOnly Property Borders As Borders
            Get
                Return New Borders(Me)
            End Get
        End Property

        Public ReadOnly Property FormatConditions As FormatConditions
            Get
                Return New FormatConditions(Me)
            End Get
        End Property

        Public ReadOnly Property Validation As Validation
            Get
                Return New Validation(Me)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim parts As New List(Of Range)
            For Each a In AreaList
                Select Case Kind
                    Case RangeKind.Rows
                        For r = a.R1 To a.R2
                            parts.Add(New Range(Sheet, {New Area(r, a.C1, r, a.C2)}))
                        Next
                    Case RangeKind.Columns
                        For c = a.C1 To a.C2
                            parts.Add(New Range(Sheet, {New Area(a.R1, c, a.R2, c)}))
                        Next
                    Case Else
                        For Each p In Positions(a)
                            parts.Add(New Range(Sheet, p.Item1, p.Item2))
                        Next
                End Select
            Next
            Return parts.GetEnumerator()
        End Function

        Friend Shared Iterator Function Positions(a As Area) As IEnumerable(Of Tuple(Of Integer, Integer))
            For r = a.R1 To a.R2
                For c = a.C1 To a.C2
                    Yield Tuple.Create(r, c)
                Next
            Next
        End Function

        ''' <summary>The value shared by every cell of the range, or DBNull when they differ. Large
        ''' areas are read through the cells that exist plus one empty cell.</summary>
        Friend Function Common(read As Func(Of CellData, Object)) As Object
            Dim result As Object = Nothing, seen = False
            For Each a In AreaList
                Dim values As New List(Of Object)
                If a.Size > Sheet.CellMap.Count Then
                    Dim inside = Sheet.CellMap.Where(Function(kv) a.Contains(Worksheet.RowOf(kv.Key), Worksheet.ColumnOf(kv.Key))).ToList()
                    values.AddRange(inside.Select(Function(kv) read(kv.Value)))
                    If inside.Count < a.Size Then values.Add(read(Nothing))
                Else
                    values.AddRange(Positions(a).Select(Function(p) read(Sheet.GetCell(p.Item1, p.Item2))))
                End If
                For Each v In values
                    If Not seen Then
                        result = v : seen = True
                    ElseIf Not Object.Equals(result, v) Then
                        Return DBNull.Value
                    End If
                Next
            Next
            Return result
        End Function

        Friend Function CommonProp(key As String, defaultValue As Object) As Object
            Return Common(Function(cell)
                              Dim v As Object = Nothing
                              If cell IsNot Nothing AndAlso cell.Props.TryGetValue(key, v) Then Return v
                              Return defaultValue
                          End Function)
        End Function

        Private Function CommonPosition(read As Func(Of Integer, Integer, Object)) As Object
            Dim result As Object = Nothing, seen = False
            For Each a In AreaList
                For Each p In Positions(a)
                    Dim v = read(p.Item1, p.Item2)
                    If Not seen Then
                        result = v : seen = True
                    ElseIf Not Object.Equals(result, v) Then
                        Return DBNull.Value
                    End If
                Next
            Next
            Return result
        End Function

        ''' <summary>Sets a format property on every cell; Nothing removes it.</summary>
        Friend Sub SetProp(key As String, value As Object)
            For Each a In AreaList
                For Each p In Positions(a)
                    Dim cell = Sheet.GetCell(p.Item1, p.Item2, value IsNot Nothing)
                    If cell Is Nothing Then Continue For
                    If value Is Nothing Then cell.Props.Remove(key) Else cell.Props(key) = value
                    Sheet.Prune(p.Item1, p.Item2)
                Next
            Next
        End Sub

        ' Late binding by name, as Excel's COM objects offer it: C# binds a dynamic call on a cell
        ' by its compile-time type, which is object for a cell taken from an indexer.
        Private Function PlainProperty(name As String) As PropertyInfo
            Return GetType(Range).GetProperties().FirstOrDefault(Function(p) String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase) AndAlso p.GetIndexParameters().Length = 0)
        End Function

        Public Overrides Function TryGetMember(binder As GetMemberBinder, ByRef result As Object) As Boolean
            Dim p = PlainProperty(binder.Name)
            If p Is Nothing Then Return False
            result = p.GetValue(Me)
            Return True
        End Function

        Public Overrides Function TrySetMember(binder As SetMemberBinder, value As Object) As Boolean
            Dim p = PlainProperty(binder.Name)
            If p Is Nothing OrElse Not p.CanWrite Then Return False
            p.SetValue(Me, value)
            Return True
        End Function

        Public Overrides Function TryInvokeMember(binder As InvokeMemberBinder, args() As Object, ByRef result As Object) As Boolean
            Dim m = GetType(Range).GetMethods().FirstOrDefault(Function(x) String.Equals(x.Name, binder.Name, StringComparison.OrdinalIgnoreCase) AndAlso
                                                                   x.GetParameters().Length >= args.Length AndAlso x.GetParameters().Skip(args.Length).All(Function(q) q.IsOptional))
            If m IsNot Nothing Then
                result = m.Invoke(Me, args.Concat(m.GetParameters().Skip(args.Length).Select(Function(q) q.DefaultValue)).ToArray())
                Return True
            End If
            ' A parameterized property called as a method, as COM late binding allows: range.Offset(-1).
            Dim p = GetType(Range).GetProperties().FirstOrDefault(Function(x) String.Equals(x.Name, binder.Name, StringComparison.OrdinalIgnoreCase) AndAlso
                                                                      x.GetIndexParameters().Length >= args.Length AndAlso x.GetIndexParameters().Length > 0 AndAlso
                                                                      x.GetIndexParameters().Skip(args.Length).All(Function(q) q.IsOptional))
            If p Is Nothing Then Return False
            result = p.GetValue(Me, args.Concat(p.GetIndexParameters().Skip(args.Length).Select(Function(q) q.DefaultValue)).ToArray())
            Return True
        End Function

        Friend Function Intersects(areas As IEnumerable(Of Area)) As Boolean
            Dim overlap As Area
            Return AreaList.Any(Function(a) areas.Any(Function(b) a.Overlap(b, overlap)))
        End Function
    End Class

    ''' <summary>Lets C# write sheet.Range["A1"], range.Offset[1, 0] and range.Resize[5] (C#
    ''' reaches Excel's parameterized properties through an indexer); VB calls the parameterized
    ''' property itself.</summary>
    Public NotInheritable Class RangeAccessor
        Private ReadOnly _get As Func(Of Object, Object, Range)

        Friend Sub New(getter As Func(Of Object, Object, Range))
            _get = getter
        End Sub

        Default Public ReadOnly Property Item(Arg1 As Object, Optional Arg2 As Object = Nothing) As Range
            Get
                Return _get(Arg1, Arg2)
            End Get
        End Property
    End Class

    Partial Public Class Areas
        Implements IEnumerable

        Private ReadOnly _range As Range

        Friend Sub New(range As Range)
            _range = range
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _range.AreaList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Range
            Get
                Return New Range(_range.Sheet, {_range.AreaList(Index - 1)})
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _range.AreaList.Select(Function(a) New Range(_range.Sheet, {a})).ToList().GetEnumerator()
        End Function
    End Class
End Namespace
