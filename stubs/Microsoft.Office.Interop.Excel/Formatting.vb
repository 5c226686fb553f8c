' Stand-in for the Excel object model (Microsoft.Office.Interop.Excel): fill, font, borders,
' conditional formats and data validation of a range. Fill, font and borders are kept on the
' cells; conditional formats and validation rules on the sheet, with the areas they apply to.
Imports System.Globalization
Imports System.Runtime.CompilerServices

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>A range's fill (or a conditional format's). Color is an OLE colour; ColorIndex
    ''' uses Excel's first eight palette colours, and xlNone (or 0) removes the fill.</summary>
    Partial Public Class Interior
        ''' <summary>
        ''' Excel's palette has 56 entries. ColorIndex values 9 to 56, which Excel accepts, fail
        ''' here, and the getter only returns 1 to 8, the nearest of these eight colours.
        ''' </summary>
        Private Shared ReadOnly Palette As Integer() = {&H0, &HFFFFFF, &HFF, &HFF00, &HFF0000, &HFFFF, &HFF00FF, &HFFFF00}
        Private Const White As Double = 16777215
        Private ReadOnly _range As Range
        Private ReadOnly _condition As FormatCondition

        Friend Sub New(range As Range)
            _range = range
        End Sub

        Friend Sub New(condition As FormatCondition)
            _condition = condition
        End Sub

        Private Function GetFill() As Object
            If _condition IsNot Nothing Then Return _condition.Fill
            Return _range.CommonProp("Interior.Color", Nothing)
        End Function

        Private Sub SetFill(value As Object)
            If _condition IsNot Nothing Then _condition.Fill = value Else _range.SetProp("Interior.Color", value)
        End Sub

        <Dynamic>
        Public Property Color As Object
            Get
                Dim fill = GetFill()
                Return If(fill Is Nothing, White, fill)
            End Get
            Set(value As Object)
                SetFill(CDbl(value))
            End Set
        End Property

        <Dynamic>
        Public Property ColorIndex As Object
            Get
                Dim fill = GetFill()
                If fill Is Nothing Then Return CInt(Constants.xlNone)
                If TypeOf fill Is DBNull Then Return fill
                Dim c = CInt(CDbl(fill))
                Return Enumerable.Range(0, Palette.Length).OrderBy(Function(i) Distance(Palette(i), c)).First() + 1
            End Get
            Set(value As Object)
                Dim i = CInt(value)
                If i = Constants.xlNone OrElse i = 0 Then
                    SetFill(Nothing)
                ElseIf i >= 1 AndAlso i <= Palette.Length Then
                    SetFill(CDbl(Palette(i - 1)))
                Else
                    Throw Area.Failed("Unable to set the ColorIndex property of the Interior class")
                End If
            End Set
        End Property

        Private Shared Function Distance(a As Integer, b As Integer) As Integer
            Dim total = 0
            For shift = 0 To 16 Step 8
                Dim d = ((a >> shift) And &HFF) - ((b >> shift) And &HFF)
                total += d * d
            Next
            Return total
        End Function
    End Class

    Partial Public Class Font
        Private ReadOnly _range As Range

        Friend Sub New(range As Range)
            _range = range
        End Sub

        ''' <summary>
        ''' Of Excel's many Font properties, only Bold exists here.
        ''' </summary>
        <Dynamic>
        Public Property Bold As Object
            Get
                Return _range.CommonProp("Font.Bold", False)
            End Get
            Set(value As Object)
                _range.SetProp("Font.Bold", CBool(value))
            End Set
        End Property
    End Class

    Partial Public Class Borders
        Private ReadOnly _range As Range

        Friend Sub New(range As Range)
            _range = range
        End Sub

        Default Public ReadOnly Property Item(Index As XlBordersIndex) As Border
            Get
                Return New Border(_range, Index)
            End Get
        End Property
    End Class

    ''' <summary>One edge of a range: the outer edges are kept on the cells along them, the inside
    ''' lines as the bottom or right edge of every cell but the last row or column.</summary>
    Partial Public Class Border
        Private ReadOnly _cells As Range
        Private ReadOnly _side As String

        ''' <summary>
        ''' Excel draws diagonal lines for xlDiagonalDown and xlDiagonalUp. Here any index other
        ''' than the six edges collects no cells, so the getters give their defaults and the setters
        ''' do nothing.
        ''' </summary>
        Friend Sub New(range As Range, index As XlBordersIndex)
            Dim parts As New List(Of Area)
            For Each a In range.AreaList
                Select Case index
                    Case XlBordersIndex.xlEdgeTop : parts.Add(New Area(a.R1, a.C1, a.R1, a.C2))
                    Case XlBordersIndex.xlEdgeBottom : parts.Add(New Area(a.R2, a.C1, a.R2, a.C2))
                    Case XlBordersIndex.xlEdgeLeft : parts.Add(New Area(a.R1, a.C1, a.R2, a.C1))
                    Case XlBordersIndex.xlEdgeRight : parts.Add(New Area(a.R1, a.C2, a.R2, a.C2))
                    Case XlBordersIndex.xlInsideHorizontal : If a.Rows > 1 Then parts.Add(New Area(a.R1, a.C1, a.R2 - 1, a.C2))
                    Case XlBordersIndex.xlInsideVertical : If a.Columns > 1 Then parts.Add(New Area(a.R1, a.C1, a.R2, a.C2 - 1))
                End Select
            Next
            _cells = If(parts.Count = 0, Nothing, New Range(range.Sheet, parts))
            Select Case index
                Case XlBordersIndex.xlEdgeTop : _side = "Top"
                Case XlBordersIndex.xlEdgeLeft : _side = "Left"
                Case XlBordersIndex.xlEdgeRight, XlBordersIndex.xlInsideVertical : _side = "Right"
                Case Else : _side = "Bottom"
            End Select
        End Sub

        Private Function GetValue(key As String, defaultValue As Object) As Object
            Return If(_cells Is Nothing, defaultValue, _cells.CommonProp("Border." & _side & "." & key, defaultValue))
        End Function

        Private Sub SetValue(key As String, value As Object)
            If _cells IsNot Nothing Then _cells.SetProp("Border." & _side & "." & key, value)
        End Sub

        <Dynamic>
        Public Property LineStyle As Object
            Get
                Return GetValue("LineStyle", CInt(XlLineStyle.xlLineStyleNone))
            End Get
            Set(value As Object)
                SetValue("LineStyle", If(CInt(value) = XlLineStyle.xlLineStyleNone, Nothing, CObj(CInt(value))))
            End Set
        End Property

        <Dynamic>
        Public Property Weight As Object
            Get
                Return GetValue("Weight", CInt(XlBorderWeight.xlThin))
            End Get
            Set(value As Object)
                SetValue("Weight", CInt(value))
            End Set
        End Property
    End Class

    ''' <summary>The conditional formats that apply to any cell of a range, in the order they were
    ''' added.</summary>
    Partial Public Class FormatConditions
        Implements IEnumerable

        Private ReadOnly _range As Range

        Friend Sub New(range As Range)
            _range = range
        End Sub

        Private Function Applying() As List(Of FormatCondition)
            Return _range.Sheet.Conditions.Where(Function(fc) _range.Intersects(fc.Areas)).ToList()
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Applying().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As FormatCondition
            Get
                Dim list = Applying(), i = CInt(Index)
                If i < 1 OrElse i > list.Count Then Throw Area.Failed("Application-defined or object-defined error")
                Return list(i - 1)
            End Get
        End Property

        Public Function Add([Type] As XlFormatConditionType, Optional [Operator] As Object = Nothing, Optional Formula1 As Object = Nothing, Optional Formula2 As Object = Nothing) As FormatCondition
            If Range.IsMissing(Formula1) OrElse CStr(Formula1).Trim() = "" Then Throw Area.Failed("Invalid procedure call or argument")
            Dim fc As New FormatCondition(_range.Sheet, _range.AreaList) With {
                .Type = CInt(Type), .Operator = If(Range.IsMissing([Operator]), Nothing, CObj(CInt([Operator]))),
                .Formula1 = CStr(Formula1), .Formula2 = If(Range.IsMissing(Formula2), Nothing, CStr(Formula2))}
            _range.Sheet.Conditions.Add(fc)
            Return fc
        End Function

        Public Sub Delete()
            For Each fc In Applying()
                fc.Delete()
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Applying().GetEnumerator()
        End Function
    End Class

    Partial Public Class FormatCondition
        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly Areas As List(Of Area)
        Friend Fill As Object

        Friend Sub New(sheet As Worksheet, areas As IEnumerable(Of Area))
            Me.Sheet = sheet
            Me.Areas = areas.ToList()
        End Sub

        <Dynamic>
        Public Property Type As Object
        <Dynamic>
        Public Property [Operator] As Object
        Public Property Formula1 As String
        Public Property Formula2 As String

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Me)
            End Get
        End Property

        Public ReadOnly Property AppliesTo As Range
            Get
                Return New Range(Sheet, Areas)
            End Get
        End Property

        Public Sub Delete()
            Sheet.Conditions.Remove(Me)
        End Sub

        Friend Function CopyTo(sheet As Worksheet) As FormatCondition
            Return New FormatCondition(sheet, Areas) With {.Type = Type, .Operator = [Operator], .Formula1 = Formula1, .Formula2 = Formula2, .Fill = Fill}
        End Function
    End Class

    ''' <summary>A data validation rule and the areas it applies to. Accepts tells whether typed
    ''' text passes it; list, number, text length and date rules are checked, others accept.</summary>
    Friend Class ValidationRule
        Public Areas As List(Of Area)
        Public Type As XlDVType
        Public AlertStyle As Integer = XlDVAlertStyle.xlValidAlertStop
        Public [Operator] As XlFormatConditionOperator = XlFormatConditionOperator.xlBetween
        Public Formula1, Formula2 As String
        Public ErrorMessage As String = "", ErrorTitle As String = "", InputMessage As String = "", InputTitle As String = ""
        Public ShowError As Boolean = True, ShowInput As Boolean = True, IgnoreBlank As Boolean = True

        Public Function Copy() As ValidationRule
            Return CType(MemberwiseClone(), ValidationRule)
        End Function

        Public Function Accepts(text As String) As Boolean
            If String.IsNullOrEmpty(text) Then Return IgnoreBlank
            Dim number As Double, day As Date
            Select Case Type
                Case XlDVType.xlValidateTextLength
                    Return Compare(text.Length)
                Case XlDVType.xlValidateWholeNumber
                    Return Double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, number) AndAlso Math.Floor(number) = number AndAlso Compare(number)
                Case XlDVType.xlValidateDecimal
                    Return Double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, number) AndAlso Compare(number)
                Case XlDVType.xlValidateDate
                    Return Date.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, day) AndAlso Compare(day.ToOADate())
                Case XlDVType.xlValidateList
                    ' A list given as a reference such as "=$A$1:$A$5" is split at commas as plain
                    ' text here, whereas Excel reads the values of the referenced cells.
                    Return (If(Formula1, "")).Split(","c).Any(Function(item) String.Equals(item.Trim(), text.Trim(), StringComparison.OrdinalIgnoreCase))
                ' Time and custom rules pass any text here, while Excel checks them.
                Case Else
                    Return True
            End Select
        End Function

        Private Function Bound(formula As String) As Double
            Dim text = If(formula, "").TrimStart("="c).Trim(""""c), number As Double, day As Date
            If Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then Return number
            If Date.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.None, day) Then Return day.ToOADate()
            ' Bounds that are references or expressions become 0 here, whereas Excel evaluates
            ' them.
            Return 0
        End Function

        Private Function Compare(value As Double) As Boolean
            Dim low = Bound(Formula1), high = Bound(Formula2)
            Select Case [Operator]
                Case XlFormatConditionOperator.xlBetween : Return value >= low AndAlso value <= high
                Case XlFormatConditionOperator.xlNotBetween : Return value < low OrElse value > high
                Case XlFormatConditionOperator.xlEqual : Return value = low
                Case XlFormatConditionOperator.xlNotEqual : Return value <> low
                Case XlFormatConditionOperator.xlGreater : Return value > low
                Case XlFormatConditionOperator.xlLess : Return value < low
                Case XlFormatConditionOperator.xlGreaterEqual : Return value >= low
                Case Else : Return value <= low
            End Select
        End Function
    End Class

    ''' <summary>The validation of a range: Add fails while any of its cells has a rule.</summary>
    Partial Public Class Validation
        Private ReadOnly _range As Range

        Friend Sub New(range As Range)
            _range = range
        End Sub

        Private Function Rules() As List(Of ValidationRule)
            Return _range.Sheet.Rules.Where(Function(v) _range.Intersects(v.Areas)).ToList()
        End Function

        Private Function Rule() As ValidationRule
            Dim found = Rules().FirstOrDefault()
            If found Is Nothing Then Throw Area.Failed("Application-defined or object-defined error")
            Return found
        End Function

        Public Sub Add([Type] As XlDVType, Optional AlertStyle As Object = Nothing, Optional [Operator] As Object = Nothing, Optional Formula1 As Object = Nothing, Optional Formula2 As Object = Nothing)
            If Rules().Count > 0 Then Throw Area.Failed("Application-defined or object-defined error")
            Dim added As New ValidationRule With {.Areas = _range.AreaList.ToList(), .Type = Type,
                .Formula1 = If(Range.IsMissing(Formula1), Nothing, Convert.ToString(Formula1, CultureInfo.InvariantCulture)),
                .Formula2 = If(Range.IsMissing(Formula2), Nothing, Convert.ToString(Formula2, CultureInfo.InvariantCulture))}
            If Not Range.IsMissing(AlertStyle) Then added.AlertStyle = CInt(AlertStyle)
            If Not Range.IsMissing([Operator]) Then added.Operator = CType(CInt([Operator]), XlFormatConditionOperator)
            _range.Sheet.Rules.Add(added)
        End Sub

        Public Sub Delete()
            For Each found In Rules()
                _range.Sheet.Rules.Remove(found)
            Next
        End Sub

        ''' <summary>
        ''' Excel's Validation also has Operator, Formula2, AlertStyle and Modify, which are missing
        ''' here.
        ''' </summary>
        Public ReadOnly Property Type As Integer
            Get
                Return Rule().Type
            End Get
        End Property

        Public ReadOnly Property Formula1 As String
            Get
                Return Rule().Formula1
            End Get
        End Property

        Public Property ErrorMessage As String
            Get
                Return Rule().ErrorMessage
            End Get
            Set(value As String)
                Rule().ErrorMessage = value
            End Set
        End Property

        Public Property ErrorTitle As String
            Get
                Return Rule().ErrorTitle
            End Get
            Set(value As String)
                Rule().ErrorTitle = value
            End Set
        End Property

        Public Property InputMessage As String
            Get
                Return Rule().InputMessage
            End Get
            Set(value As String)
                Rule().InputMessage = value
            End Set
        End Property

        Public Property InputTitle As String
            Get
                Return Rule().InputTitle
            End Get
            Set(value As String)
                Rule().InputTitle = value
            End Set
        End Property

        Public Property ShowError As Boolean
            Get
                Return Rule().ShowError
            End Get
            Set(value As Boolean)
                Rule().ShowError = value
            End Set
        End Property

        Public Property ShowInput As Boolean
            Get
                Return Rule().ShowInput
            End Get
            Set(value As Boolean)
                Rule().ShowInput = value
            End Set
        End Property

        Public Property IgnoreBlank As Boolean
            Get
                Return Rule().IgnoreBlank
            End Get
            Set(value As Boolean)
                Rule().IgnoreBlank = value
            End Set
        End Property

        ''' <summary>Whether the first cell's value passes the rule.</summary>
        Public ReadOnly Property Value As Boolean
            Get
                Return Rule().Accepts(CStr(_range.Sheet.DisplayText(_range.Row, _range.Column)))
            End Get
        End Property
    End Class
End Namespace
