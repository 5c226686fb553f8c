' Stand-in for the Excel object model (Microsoft.Office.Interop.Excel): workbooks, their sheets,
' windows and custom document properties. A workbook opens from and saves to the stand-in's own
' text file format (see WorkbookFile), whatever the file's extension.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Excel

    Partial Public Class Workbook
        Friend ReadOnly SheetList As New List(Of Worksheet)
        Friend ReadOnly NameList As New List(Of Name)
        Friend ReadOnly Properties As New DocumentProperties
        Friend CurrentSheet As Worksheet
        Private _fullName As String

        Friend Sub New(application As Application, name As String)
            Me.Application = application
            _fullName = name
            Window = New Window(Me)
        End Sub

        Public ReadOnly Property Application As Application

        <Dynamic>
        Public ReadOnly Property Parent As Object
            Get
                Return Application
            End Get
        End Property

        Public ReadOnly Property Window As Window

        Public ReadOnly Property Name As String
            Get
                Return IO.Path.GetFileName(_fullName)
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return _fullName
            End Get
        End Property

        Public ReadOnly Property Path As String
            Get
                Return If(IO.Path.IsPathRooted(_fullName), IO.Path.GetDirectoryName(_fullName), "")
            End Get
        End Property

        Public Property Saved As Boolean = True

        Public ReadOnly Property Sheets As Sheets
            Get
                Return New Sheets(Me)
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return New Worksheets(Me)
            End Get
        End Property

        <Dynamic>
        Public ReadOnly Property ActiveSheet As Object
            Get
                Return CurrentSheet
            End Get
        End Property

        Public ReadOnly Property Names As Names
            Get
                Return New Names(Me, Nothing)
            End Get
        End Property

        <Dynamic>
        Public ReadOnly Property CustomDocumentProperties As Object
            Get
                Return Properties
            End Get
        End Property

        Public Sub Activate()
            Application.ActivateWorkbook(Me)
        End Sub

        Public Sub Save()
            WorkbookFile.Save(Me, IO.Path.GetFullPath(_fullName))
            Saved = True
        End Sub

        ''' <summary>Saves under a new name, which the workbook then carries; an existing file is
        ''' replaced.</summary>
        Public Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing, Optional AccessMode As XlSaveAsAccessMode = XlSaveAsAccessMode.xlNoChange, Optional ConflictResolution As Object = Nothing, Optional AddToMru As Object = Nothing, Optional TextCodepage As Object = Nothing, Optional TextVisualLayout As Object = Nothing, Optional Local As Object = Nothing)
            Dim target = IO.Path.GetFullPath(If(Range.IsMissing(Filename), _fullName, CStr(Filename)))
            WorkbookFile.Save(Me, target)
            _fullName = target
            Saved = True
        End Sub

        ''' <summary>Saves a copy; the open workbook keeps its name.</summary>
        Public Sub SaveCopyAs(Optional Filename As Object = Nothing)
            WorkbookFile.Save(Me, IO.Path.GetFullPath(CStr(Filename)))
        End Sub

        ''' <summary>Raises WorkbookBeforeClose, which may cancel; otherwise saves when asked and
        ''' closes.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing)
            Dim cancel = False
            Application.OnWorkbookBeforeClose(Me, cancel)
            If cancel Then Return
            ' When SaveChanges is omitted, unsaved changes are dropped without a prompt here,
            ' whereas Excel asks the user whether to save them when alerts are shown.
            If Not Range.IsMissing(SaveChanges) AndAlso CBool(SaveChanges) Then
                If Range.IsMissing(Filename) Then Save() Else SaveAs(Filename)
            End If
            Application.RemoveWorkbook(Me)
        End Sub

        ' ---- sheets ----

        Friend Function FindSheet(name As String) As Worksheet
            Return SheetList.FirstOrDefault(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Friend Function NewSheetName(baseName As String) As String
            Dim n = 1
            Do While FindSheet(baseName & n) IsNot Nothing
                n += 1
            Loop
            Return baseName & n
        End Function

        Friend Function AddSheet(name As String, position As Integer) As Worksheet
            Dim sheet As New Worksheet(Me, name)
            SheetList.Insert(Math.Min(Math.Max(position, 0), SheetList.Count), sheet)
            Return sheet
        End Function

        Friend Sub ActivateSheet(sheet As Worksheet)
            If Application.ActiveWorkbook IsNot Me Then Application.ActivateWorkbook(Me)
            If CurrentSheet Is sheet Then Return
            CurrentSheet = sheet
            Application.OnSheetActivate(sheet)
        End Sub

        Friend Sub RemoveSheet(sheet As Worksheet)
            If SheetList.Count = 1 Then Throw Area.Failed("A workbook must contain at least one visible worksheet.")
            Dim position = SheetList.IndexOf(sheet)
            SheetList.Remove(sheet)
            NameList.RemoveAll(Function(n) n.Scope Is sheet)
            If CurrentSheet Is sheet Then
                CurrentSheet = Nothing
                ActivateSheet(SheetList(Math.Min(position, SheetList.Count - 1)))
            End If
        End Sub

        Friend Sub CopySheet(source As Worksheet, before As Worksheet, after As Worksheet)
            Dim n = 2
            Do While FindSheet(source.Name & " (" & n & ")") IsNot Nothing
                n += 1
            Loop
            ' With neither Before nor After given, the copy is appended to this workbook, whereas
            ' Excel puts it into a new workbook.
            Dim position = If(before IsNot Nothing, SheetList.IndexOf(before), If(after IsNot Nothing, SheetList.IndexOf(after) + 1, SheetList.Count))
            Dim copy = AddSheet(source.Name & " (" & n & ")", position)
            For Each kv In source.CellMap
                copy.CellMap(kv.Key) = kv.Value.Copy()
            Next
            For Each kv In source.ColumnWidths
                copy.ColumnWidths(kv.Key) = kv.Value
            Next
            copy.Merged.AddRange(source.Merged)
            For Each fc In source.Conditions
                copy.Conditions.Add(fc.CopyTo(copy))
            Next
            For Each rule In source.Rules
                copy.Rules.Add(rule.Copy())
            Next
            ' Names on the source sheet, and workbook names that refer to it, are repeated as names
            ' of the copy that refer to the copy.
            For Each nm In NameList.Where(Function(x) x.Scope Is source OrElse (x.Scope Is Nothing AndAlso x.RefSheet Is source)).ToList()
                If NameList.Any(Function(x) x.Scope Is copy AndAlso String.Equals(x.LocalName, nm.LocalName, StringComparison.OrdinalIgnoreCase)) Then Continue For
                NameList.Add(New Name(Me, copy, nm.LocalName) With {.RefSheet = If(nm.RefSheet Is source, copy, nm.RefSheet), .RefAreas = nm.RefAreas, .Formula = nm.Formula})
            Next
            ActivateSheet(copy)
        End Sub
    End Class

    ''' <summary>The sheets of a workbook, by name or 1-based index.</summary>
    Partial Public Class Sheets
        Implements IEnumerable

        Friend ReadOnly Workbook As Workbook

        Friend Sub New(workbook As Workbook)
            Me.Workbook = workbook
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Workbook.SheetList.Count
            End Get
        End Property

        <Dynamic>
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                If TypeOf Index Is String Then
                    Dim sheet = Workbook.FindSheet(CStr(Index))
                    If sheet Is Nothing Then Throw Area.Failed("Subscript out of range")
                    Return sheet
                End If
                Dim i = CInt(Index)
                If i < 1 OrElse i > Workbook.SheetList.Count Then Throw Area.Failed("Subscript out of range")
                Return Workbook.SheetList(i - 1)
            End Get
        End Property

        ''' <summary>Adds Count new sheets before Before, after After, or before the active sheet;
        ''' the last one added becomes active and is returned.</summary>
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing, Optional Count As Object = Nothing, Optional [Type] As Object = Nothing) As <Dynamic> Object
            ' Type is ignored, so only worksheets are added, whereas Excel can also add chart and
            ' other sheet types.
            Dim position As Integer
            If TypeOf Before Is Worksheet Then
                position = Workbook.SheetList.IndexOf(CType(Before, Worksheet))
            ElseIf TypeOf After Is Worksheet Then
                position = Workbook.SheetList.IndexOf(CType(After, Worksheet)) + 1
            Else
                position = Math.Max(Workbook.SheetList.IndexOf(Workbook.CurrentSheet), 0)
            End If
            Dim sheet As Worksheet = Nothing
            For i = 1 To If(Range.IsMissing(Count), 1, CInt(Count))
                sheet = Workbook.AddSheet(Workbook.NewSheetName("Sheet"), position)
                position += 1
            Next
            Workbook.ActivateSheet(sheet)
            Return sheet
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Workbook.SheetList.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>The worksheets of a workbook (every sheet of the stand-in is a worksheet).</summary>
    Partial Public Class Worksheets
        Inherits Sheets

        Friend Sub New(workbook As Workbook)
            MyBase.New(workbook)
        End Sub
    End Class

    Partial Public Class Workbooks
        Implements IEnumerable

        Private ReadOnly _application As Application

        Friend Sub New(application As Application)
            _application = application
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _application.WorkbookList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Workbook
            Get
                If TypeOf Index Is String Then
                    Dim found = _application.WorkbookList.FirstOrDefault(Function(w) String.Equals(w.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If found Is Nothing Then Throw Area.Failed("Subscript out of range")
                    Return found
                End If
                ' An index out of range fails here with the list's own exception, not with Excel's
                ' "Subscript out of range" error, which the Sheets indexer imitates.
                Return _application.WorkbookList(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>A new workbook with one sheet, Sheet1, made active.</summary>
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            ' Template is ignored, so the new workbook always starts with a single sheet, whereas
            ' Excel bases it on the given template file or sheet type.
            Dim n = 1
            Do While _application.WorkbookList.Any(Function(w) w.Name = "Book" & n)
                n += 1
            Loop
            Dim book As New Workbook(_application, "Book" & n)
            book.CurrentSheet = book.AddSheet("Sheet1", 0)
            _application.WorkbookList.Add(book)
            book.Activate()
            Return book
        End Function

        ''' <summary>Opens a workbook file written by the stand-in and makes it active; a workbook
        ''' already open under that path is activated instead.</summary>
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing, Optional Format As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional IgnoreReadOnlyRecommended As Object = Nothing, Optional Origin As Object = Nothing, Optional Delimiter As Object = Nothing, Optional Editable As Object = Nothing, Optional Notify As Object = Nothing, Optional Converter As Object = Nothing, Optional AddToMru As Object = Nothing, Optional Local As Object = Nothing, Optional CorruptLoad As Object = Nothing) As Workbook
            Dim path = IO.Path.GetFullPath(Filename)
            Dim book = _application.WorkbookList.FirstOrDefault(Function(w) String.Equals(w.FullName, path, StringComparison.OrdinalIgnoreCase))
            If book Is Nothing Then
                If Not File.Exists(path) Then Throw Area.Failed("'" & Filename & "' could not be found.")
                book = WorkbookFile.Load(_application, path)
                _application.WorkbookList.Add(book)
            End If
            book.Activate()
            Return book
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _application.WorkbookList.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>The window a workbook is shown in; its caption is the workbook's name.</summary>
    Partial Public Class Window
        Private ReadOnly _workbook As Workbook

        Friend Sub New(workbook As Workbook)
            _workbook = workbook
        End Sub

        <Dynamic>
        Public ReadOnly Property Caption As Object
            Get
                Return _workbook.Name
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return _workbook.Application
            End Get
        End Property

        <Dynamic>
        Public ReadOnly Property ActiveSheet As Object
            Get
                Return _workbook.CurrentSheet
            End Get
        End Property

        Public ReadOnly Property ActiveCell As Range
            Get
                Dim sheet = _workbook.CurrentSheet
                Return New Range(sheet, sheet.ActiveRow, sheet.ActiveColumn)
            End Get
        End Property

        Public Sub Activate()
            _workbook.Activate()
        End Sub
    End Class
End Namespace
