' Stand-in for the Excel object model (Microsoft.Office.Interop.Excel): defined names. A name
' belongs to the workbook or to one sheet ("Sheet2!Total"), and refers either to cells, kept as
' sheet and areas so that it follows sheet renames, or to other text such as "=#REF!".
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>The names of a workbook (workbook and sheet names alike) or of one sheet.</summary>
    Partial Public Class Names
        Implements IEnumerable

        Private ReadOnly _workbook As Workbook
        Private ReadOnly _scope As Worksheet

        Friend Sub New(workbook As Workbook, scope As Worksheet)
            _workbook = workbook
            _scope = scope
        End Sub

        Private Function Listed() As List(Of Name)
            Return _workbook.NameList.Where(Function(n) _scope Is Nothing OrElse n.Scope Is _scope).ToList()
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Listed().Count
            End Get
        End Property

        ''' <summary>Defines a name, or redefines an existing one. RefersTo is a Range or text such
        ''' as "=Sheet1!$A$1:$A$10"; text without a sheet refers to the active sheet. "Sheet2!X"
        ''' defines a name of Sheet2.</summary>
        Public Function Add(Optional Name As Object = Nothing, Optional RefersTo As Object = Nothing, Optional Visible As Object = Nothing, Optional MacroType As Object = Nothing, Optional ShortcutKey As Object = Nothing, Optional Category As Object = Nothing, Optional NameLocal As Object = Nothing, Optional RefersToLocal As Object = Nothing, Optional CategoryLocal As Object = Nothing, Optional RefersToR1C1 As Object = Nothing, Optional RefersToR1C1Local As Object = Nothing) As Name
            Dim text = CStr(If(Range.IsMissing(Name), NameLocal, Name))
            Dim scope = _scope, sheetName As String = Nothing, localName As String = Nothing
            Area.SplitSheet(text, sheetName, localName)
            If sheetName IsNot Nothing Then
                scope = _workbook.FindSheet(sheetName)
                If scope Is Nothing Then Throw Area.Failed("The name that you entered is not valid.")
            End If
            Excel.Name.CheckName(localName)
            Dim found = _workbook.NameList.FirstOrDefault(Function(n) n.Scope Is scope AndAlso String.Equals(n.LocalName, localName, StringComparison.OrdinalIgnoreCase))
            If found Is Nothing Then
                found = New Name(_workbook, scope, localName)
                _workbook.NameList.Add(found)
            End If
            ' RefersToR1C1 text goes through the same A1 parsing as RefersTo in this stub, unlike
            ' Excel, which reads it in R1C1 notation. MacroType, ShortcutKey, Category and
            ' CategoryLocal are ignored here, while Excel uses them to define macro names.
            found.RefersTo = If(Range.IsMissing(RefersTo), If(RefersToLocal, RefersToR1C1), RefersTo)
            If Not Range.IsMissing(Visible) Then found.Visible = CBool(Visible)
            Return found
        End Function

        ''' <summary>The name with this text ("Total", "Sheet2!Total"), this 1-based index, or this
        ''' RefersTo; fails when there is none.</summary>
        Public Function Item(Optional Index As Object = Nothing, Optional IndexLocal As Object = Nothing, Optional RefersTo As Object = Nothing) As Name
            Dim names = Listed(), key = If(Range.IsMissing(Index), IndexLocal, Index)
            Dim found As Name = Nothing
            If TypeOf key Is String Then
                found = names.FirstOrDefault(Function(n) String.Equals(n.Name, CStr(key), StringComparison.OrdinalIgnoreCase))
                If found Is Nothing AndAlso _scope IsNot Nothing Then found = names.FirstOrDefault(Function(n) String.Equals(n.LocalName, CStr(key), StringComparison.OrdinalIgnoreCase))
            ElseIf Not Range.IsMissing(key) Then
                Dim i = CInt(key)
                If i >= 1 AndAlso i <= names.Count Then found = names(i - 1)
            ElseIf Not Range.IsMissing(RefersTo) Then
                found = names.FirstOrDefault(Function(n) String.Equals(n.RefersTo, CStr(RefersTo), StringComparison.OrdinalIgnoreCase))
            End If
            If found Is Nothing Then Throw Area.Failed("Invalid name: " & CStr(If(key, RefersTo)))
            Return found
        End Function

        ''' <summary>Excel's hidden default member; the same as Item.</summary>
        Public Function _Default(Optional Index As Object = Nothing, Optional IndexLocal As Object = Nothing, Optional RefersTo As Object = Nothing) As Name
            Return Item(Index, IndexLocal, RefersTo)
        End Function

        ''' <summary>VB's form Names("Total"); the same as Item.</summary>
        Default Public ReadOnly Property Entry(Index As Object, Optional IndexLocal As Object = Nothing, Optional RefersTo As Object = Nothing) As Name
            Get
                Return Item(Index, IndexLocal, RefersTo)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Listed().GetEnumerator()
        End Function
    End Class

    Partial Public Class Name
        Friend ReadOnly Workbook As Workbook
        Friend ReadOnly Scope As Worksheet
        Friend LocalName As String
        Friend RefSheet As Worksheet
        Friend RefAreas As List(Of Area)
        Friend Formula As String

        Friend Sub New(workbook As Workbook, scope As Worksheet, localName As String)
            Me.Workbook = workbook
            Me.Scope = scope
            Me.LocalName = localName
        End Sub

        ''' <summary>Names start with a letter, "_" or "\", go on with letters, digits, "_", "." or
        ''' "\", and must not read as a cell reference.</summary>
        Friend Shared Sub CheckName(text As String)
            Dim dummy As Area
            If String.IsNullOrEmpty(text) OrElse text.Length > 255 OrElse Not Regex.IsMatch(text, "^[\p{L}_\\][\p{L}\p{N}_.\\?]*$") OrElse
                Area.TryParse(text, dummy) OrElse Regex.IsMatch(text, "^[RrCc]$|^[Rr][0-9]*[Cc][0-9]*$") Then
                Throw Area.Failed("The name that you entered is not valid.")
            End If
        End Sub

        ''' <summary>"Total", or "Sheet2!Total" for a sheet's name. Renaming checks the new name.</summary>
        Public Property Name As String
            Get
                Return If(Scope Is Nothing, LocalName, Area.SheetPrefix(Scope.Name) & "!" & LocalName)
            End Get
            Set(value As String)
                Dim sheetName As String = Nothing, local As String = Nothing
                Area.SplitSheet(value, sheetName, local)
                CheckName(local)
                If Workbook.NameList.Any(Function(n) n IsNot Me AndAlso n.Scope Is Scope AndAlso String.Equals(n.LocalName, local, StringComparison.OrdinalIgnoreCase)) Then
                    Throw Area.Failed("The name already exists.")
                End If
                LocalName = local
            End Set
        End Property

        Private ReadOnly Property SheetAlive As Boolean
            Get
                Return RefSheet IsNot Nothing AndAlso Workbook.SheetList.Contains(RefSheet)
            End Get
        End Property

        ''' <summary>"=Sheet1!$A$1:$A$10"; "=#REF!$A$1" once the sheet is gone.</summary>
        Public Property RefersTo As Object
            Get
                If Formula IsNot Nothing Then Return Formula
                Dim sheetRef = If(SheetAlive, Area.SheetPrefix(RefSheet.Name), "#REF")
                Return "=" & String.Join(",", RefAreas.Select(Function(a) sheetRef & "!" & a.ToA1(True, True)))
            End Get
            Set(value As Object)
                Formula = Nothing : RefSheet = Nothing : RefAreas = Nothing
                If TypeOf value Is Range Then
                    RefSheet = CType(value, Range).Sheet
                    RefAreas = CType(value, Range).AreaList.ToList()
                    Return
                End If
                Dim text = CStr(value).Trim()
                If text.StartsWith("=") Then text = text.Substring(1)
                Dim areas As New List(Of Area), sheet As Worksheet = Nothing
                For Each part In Area.SplitList(text)
                    Dim sheetName As String = Nothing, reference As String = Nothing, a As Area
                    Area.SplitSheet(part, sheetName, reference)
                    Dim target = If(sheetName Is Nothing, If(Scope, Workbook.CurrentSheet), Workbook.FindSheet(sheetName))
                    If target Is Nothing OrElse (sheet IsNot Nothing AndAlso target IsNot sheet) OrElse Not Area.TryParse(reference, a) Then
                        Formula = "=" & text
                        Return
                    End If
                    sheet = target
                    areas.Add(a)
                Next
                RefSheet = sheet
                RefAreas = areas
            End Set
        End Property

        <Dynamic>
        Public ReadOnly Property Value As Object
            Get
                Return RefersTo
            End Get
        End Property

        Public ReadOnly Property RefersToRange As Range
            Get
                If Formula IsNot Nothing OrElse Not SheetAlive Then Throw Area.Failed("Application-defined or object-defined error")
                Return New Range(RefSheet, RefAreas)
            End Get
        End Property

        Public Property Visible As Boolean = True

        <Dynamic>
        Public ReadOnly Property Parent As Object
            Get
                Return If(CObj(Scope), Workbook)
            End Get
        End Property

        Public Sub Delete()
            Workbook.NameList.Remove(Me)
        End Sub

        Friend Function RefersToSame(target As Range) As Boolean
            Return Formula Is Nothing AndAlso RefSheet Is target.Sheet AndAlso RefAreas.SequenceEqual(target.AreaList)
        End Function
    End Class
End Namespace
