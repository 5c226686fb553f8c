' Stand-in for the Excel object model (Microsoft.Office.Interop.Excel): a rectangle of cells and
' the A1 notation used to read and write it ("$A$1:$B$10", "A:A", "3:3", "'My Sheet'!B2").
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Holds a rectangle of worksheet cells within Excel's limits of 1,048,576 rows and 16,384
    ''' columns. The constructor swaps corners so that R1 &lt;= R2 and C1 &lt;= C2, and it throws
    ''' the COMException from Failed for anything outside the sheet. TryParse reads one A1 reference
    ''' as a single cell, a cell-to-cell range, whole columns or whole rows. ToA1 writes an area
    ''' back, using the column form for full-height areas and the row form for full-width ones.
    ''' SplitSheet removes a sheet prefix, SplitList splits a comma list outside quotes, and
    ''' SheetPrefix quotes a sheet name that is not a plain identifier or would parse as a cell.
    ''' </summary>
    Friend Structure Area
        Public Const MaxRow As Integer = 1048576
        Public Const MaxColumn As Integer = 16384

        Public R1, C1, R2, C2 As Integer

        Public Sub New(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            Me.R1 = Math.Min(r1, r2) : Me.R2 = Math.Max(r1, r2)
            Me.C1 = Math.Min(c1, c2) : Me.C2 = Math.Max(c1, c2)
            If Me.R1 < 1 OrElse Me.C1 < 1 OrElse Me.R2 > MaxRow OrElse Me.C2 > MaxColumn Then
                Throw Failed("The reference is outside the worksheet.")
            End If
        End Sub

        Public ReadOnly Property Rows As Integer
            Get
                Return R2 - R1 + 1
            End Get
        End Property

        Public ReadOnly Property Columns As Integer
            Get
                Return C2 - C1 + 1
            End Get
        End Property

        Public ReadOnly Property Size As Long
            Get
                Return CLng(Rows) * Columns
            End Get
        End Property

        Public Function Contains(r As Integer, c As Integer) As Boolean
            Return r >= R1 AndAlso r <= R2 AndAlso c >= C1 AndAlso c <= C2
        End Function

        Public Function Overlap(other As Area, ByRef result As Area) As Boolean
            Dim r1 = Math.Max(Me.R1, other.R1), r2 = Math.Min(Me.R2, other.R2)
            Dim c1 = Math.Max(Me.C1, other.C1), c2 = Math.Min(Me.C2, other.C2)
            If r1 > r2 OrElse c1 > c2 Then Return False
            result = New Area(r1, c1, r2, c2)
            Return True
        End Function

        ''' <summary>A1 text of the area; whole columns read "$A:$A" and whole rows "$3:$3".</summary>
        Public Function ToA1(rowAbsolute As Boolean, columnAbsolute As Boolean) As String
            Dim rd = If(rowAbsolute, "$", ""), cd = If(columnAbsolute, "$", "")
            If R1 = 1 AndAlso R2 = MaxRow Then Return cd & ColumnName(C1) & ":" & cd & ColumnName(C2)
            If C1 = 1 AndAlso C2 = MaxColumn Then Return rd & R1 & ":" & rd & R2
            Dim first = cd & ColumnName(C1) & rd & R1
            If R1 = R2 AndAlso C1 = C2 Then Return first
            Return first & ":" & cd & ColumnName(C2) & rd & R2
        End Function

        Public Shared Function ColumnName(column As Integer) As String
            Dim name = ""
            Do While column > 0
                Dim m = (column - 1) Mod 26
                name = ChrW(65 + m) & name
                column = (column - m) \ 26
            Loop
            Return name
        End Function

        Private Shared ReadOnly CellPattern As New Regex("^\$?([A-Za-z]{1,3})\$?([0-9]{1,7})$")
        Private Shared ReadOnly ColumnPattern As New Regex("^\$?([A-Za-z]{1,3})$")
        Private Shared ReadOnly RowPattern As New Regex("^\$?([0-9]{1,7})$")

        Private Shared Function ColumnNumber(letters As String) As Integer
            Dim n = 0
            For Each ch In letters.ToUpperInvariant()
                n = n * 26 + (AscW(ch) - 64)
            Next
            Return n
        End Function

        ''' <summary>Reads one area such as "$A$1:$B$3", "B2", "A:C" or "2:5"; False when the text
        ''' is no cell reference.</summary>
        Public Shared Function TryParse(text As String, ByRef result As Area) As Boolean
            Dim parts = text.Trim().Split(":"c)
            If parts.Length > 2 Then Return False
            Dim m1 = CellPattern.Match(parts(0))
            If parts.Length = 1 Then
                If Not m1.Success Then Return False
                Dim c = ColumnNumber(m1.Groups(1).Value), r = CInt(m1.Groups(2).Value)
                If c > MaxColumn OrElse r < 1 OrElse r > MaxRow Then Return False
                result = New Area(r, c, r, c)
                Return True
            End If
            Dim m2 = CellPattern.Match(parts(1))
            If m1.Success AndAlso m2.Success Then
                Dim c1 = ColumnNumber(m1.Groups(1).Value), c2 = ColumnNumber(m2.Groups(1).Value)
                Dim r1 = CInt(m1.Groups(2).Value), r2 = CInt(m2.Groups(2).Value)
                If Math.Max(c1, c2) > MaxColumn OrElse Math.Min(r1, r2) < 1 OrElse Math.Max(r1, r2) > MaxRow Then Return False
                result = New Area(r1, c1, r2, c2)
                Return True
            End If
            Dim k1 = ColumnPattern.Match(parts(0)), k2 = ColumnPattern.Match(parts(1))
            If k1.Success AndAlso k2.Success Then
                result = New Area(1, ColumnNumber(k1.Groups(1).Value), MaxRow, ColumnNumber(k2.Groups(1).Value))
                Return True
            End If
            Dim w1 = RowPattern.Match(parts(0)), w2 = RowPattern.Match(parts(1))
            If w1.Success AndAlso w2.Success AndAlso CInt(w1.Groups(1).Value) >= 1 AndAlso CInt(w2.Groups(1).Value) <= MaxRow Then
                result = New Area(CInt(w1.Groups(1).Value), 1, CInt(w2.Groups(1).Value), MaxColumn)
                Return True
            End If
            Return False
        End Function

        ''' <summary>Sheet name as a reference writes it: quoted when it holds anything but letters,
        ''' digits, underscores and periods, or could be read as a cell.</summary>
        Public Shared Function SheetPrefix(sheetName As String) As String
            Dim dummy As Area
            If Regex.IsMatch(sheetName, "^[A-Za-z_][A-Za-z0-9_.]*$") AndAlso Not TryParse(sheetName, dummy) Then Return sheetName
            Return "'" & sheetName.Replace("'", "''") & "'"
        End Function

        ''' <summary>Splits "Sheet!ref" or "'My Sheet'!ref" into sheet name (Nothing when absent) and
        ''' reference.</summary>
        Public Shared Sub SplitSheet(text As String, ByRef sheetName As String, ByRef reference As String)
            text = text.Trim()
            Dim bang = text.LastIndexOf("!"c)
            If bang < 0 Then
                sheetName = Nothing : reference = text
                Return
            End If
            sheetName = text.Substring(0, bang)
            reference = text.Substring(bang + 1)
            If sheetName.Length >= 2 AndAlso sheetName.StartsWith("'") AndAlso sheetName.EndsWith("'") Then
                sheetName = sheetName.Substring(1, sheetName.Length - 2).Replace("''", "'")
            End If
        End Sub

        ''' <summary>Splits a list of references at the commas that are not inside quotes.</summary>
        Public Shared Function SplitList(text As String) As List(Of String)
            Dim parts As New List(Of String), start = 0, quoted = False
            For i = 0 To text.Length - 1
                If text(i) = "'"c Then quoted = Not quoted
                If text(i) = ","c AndAlso Not quoted Then
                    parts.Add(text.Substring(start, i - start)) : start = i + 1
                End If
            Next
            parts.Add(text.Substring(start))
            Return parts
        End Function

        ''' <summary>The error Excel raises for a failed call (HRESULT 0x800A03EC).</summary>
        Public Shared Function Failed(message As String) As COMException
            Return New COMException(message, &H800A03EC)
        End Function
    End Structure
End Namespace
