' Stand-in for the Excel object model (Microsoft.Office.Interop.Excel): the application, found by
' VB's CreateObject("Excel.Application"). It holds the open workbooks, the active workbook, sheet
' and cell, the application settings the add-ins switch, the command bars, and raises Excel's
' application events. A few members marked "host hook" let the host program play the user's part.
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Excel

    Public Interface _Application
        ReadOnly Property Version As String
    End Interface

    <ProgId("Excel.Application")>
    Partial Public Class Application
        Implements _Application

        Friend ReadOnly WorkbookList As New List(Of Workbook)
        Private _activeWorkbook As Workbook
        Private _interactive As Boolean = True
        Private _cellEditMode As Boolean

        Public Event SheetActivate(Sh As Object)
        Public Event SheetChange(Sh As Object, Target As Range)
        Public Event SheetSelectionChange(Sh As Object, Target As Range)
        Public Event SheetBeforeRightClick(Sh As Object, Target As Range, ByRef Cancel As Boolean)
        Public Event WorkbookActivate(Wb As Workbook)
        Public Event WindowActivate(Wb As Workbook, Wn As Window)
        Public Event WorkbookBeforeClose(Wb As Workbook, ByRef Cancel As Boolean)

        Public Sub New()
            Workbooks = New Workbooks(Me)
            ' In this stub, the command bars start with only a Cell bar that holds this one
            ' button, whereas Excel comes with many built-in bars and controls.
            CommandBars = New CommandBars()
            ' The cell context menu starts with Excel's own entry for clearing the selection.
            Dim clear = CType(CommandBars.Add("Cell").Controls.Add(MsoControlType.msoControlButton), CommandBarButton)
            clear.Caption = "Clear Co&ntents"
            clear.Id = 3125
            AddHandler clear.Click, Sub(ctrl As CommandBarButton, ByRef cancel As Boolean)
                                        If Selection IsNot Nothing Then CType(Selection, Range).ClearContents()
                                    End Sub
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Name As String = "Microsoft Excel"
        ''' <summary>
        ''' In this stub, Version is fixed at "16.0", whereas Excel reports the version that is
        ''' actually installed.
        ''' </summary>
        Public ReadOnly Property Version As String = "16.0" Implements _Application.Version
        Public ReadOnly Property Workbooks As Workbooks
        Public ReadOnly Property CommandBars As CommandBars

        ''' <summary>The handle of the window Excel's workbooks are shown in; the host sets it.</summary>
        Public Property Hwnd As Integer
        Public Property Visible As Boolean
        Public Property DisplayAlerts As Boolean = True
        Public Property EnableEvents As Boolean = True
        Public Property ScreenUpdating As Boolean = True
        Public Property DisplayStatusBar As Boolean = True
        Public Property Calculation As XlCalculation = XlCalculation.xlCalculationAutomatic

        ''' <summary>The status bar text, or False when Excel shows its own.</summary>
        <Dynamic>
        Public Property StatusBar As Object = False

        ''' <summary>Fails to change while a cell is being edited, as in Excel.</summary>
        Public Property Interactive As Boolean
            Get
                Return _interactive
            End Get
            Set(value As Boolean)
                If _cellEditMode Then Throw New COMException("Call was rejected by callee.", &H80010001)
                _interactive = value
            End Set
        End Property

        ''' <summary>Host hook: True while the user edits a cell in place.</summary>
        Public Property CellEditMode As Boolean
            Get
                Return _cellEditMode
            End Get
            Set(value As Boolean)
                If value = _cellEditMode Then Return
                _cellEditMode = value
                CommandBars.RaiseOnUpdate()
            End Set
        End Property

        ''' <summary>Host hook: whether one of Excel's own ribbon commands is enabled; the File
        ''' commands are off while a cell is being edited.</summary>
        Public Function GetBuiltInControlEnabled(idMso As String) As Boolean
            Return Not (_cellEditMode AndAlso idMso.StartsWith("File", StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>Host hook: the user right-clicked the target; returns True when a handler
        ''' cancelled the context menu.</summary>
        Public Function UserRightClick(target As Range) As Boolean
            Dim cancel = False
            If EnableEvents Then RaiseEvent SheetBeforeRightClick(target.Sheet, target, cancel)
            Return cancel
        End Function

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return _activeWorkbook
            End Get
        End Property

        <Dynamic>
        Public ReadOnly Property ActiveSheet As Object
            Get
                Return _activeWorkbook?.CurrentSheet
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Window
            Get
                Return _activeWorkbook?.Window
            End Get
        End Property

        Public ReadOnly Property ActiveCell As Range
            Get
                Dim sheet = _activeWorkbook?.CurrentSheet
                If sheet Is Nothing Then Return Nothing
                Return New Range(sheet, sheet.ActiveRow, sheet.ActiveColumn)
            End Get
        End Property

        <Dynamic>
        Public ReadOnly Property Selection As Object
            Get
                Dim sheet = _activeWorkbook?.CurrentSheet
                If sheet Is Nothing Then Return Nothing
                Return New Range(sheet, sheet.SelectionAreas)
            End Get
        End Property

        Private ReadOnly Property OpenBook As Workbook
            Get
                If _activeWorkbook Is Nothing Then Throw Area.Failed("No workbook is open.")
                Return _activeWorkbook
            End Get
        End Property

        Public ReadOnly Property Names As Names
            Get
                Return OpenBook.Names
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return OpenBook.Sheets
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return OpenBook.Worksheets
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return OpenBook.CurrentSheet.Cells
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return OpenBook.CurrentSheet.Rows
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return OpenBook.CurrentSheet.Columns
            End Get
        End Property

        ''' <summary>The cells the ranges share, or Nothing; ranges on different sheets fail.</summary>
        Public Function Intersect(Arg1 As Range, Arg2 As Range, ParamArray Args() As Object) As Range
            Dim all = {Arg1, Arg2}.Concat(Args.OfType(Of Range)()).ToList()
            If all.Any(Function(r) r.Sheet IsNot Arg1.Sheet) Then Throw Area.Failed("Method 'Intersect' of object '_Application' failed")
            Dim current = Arg1.AreaList
            For Each other In all.Skip(1)
                Dim result As New List(Of Area)
                For Each a In current
                    For Each b In other.AreaList
                        Dim overlap As Area
                        If a.Overlap(b, overlap) Then result.Add(overlap)
                    Next
                Next
                If result.Count = 0 Then Return Nothing
                current = result
            Next
            Return New Range(Arg1.Sheet, current)
        End Function

        ''' <summary>Regional settings from the current culture: date order (0 month-day-year, 1
        ''' day-month-year, 2 year-month-day), list, decimal and thousands separators.</summary>
        <Dynamic>
        Public ReadOnly Property International(Optional Index As Object = Nothing) As Object
            Get
                Dim culture = CultureInfo.CurrentCulture
                ' This stub answers only these four international settings, taken from .NET's
                ' current culture, and throws for any other index, whereas Excel gives a value for
                ' every XlApplicationInternational setting. Date order compares where d, m and y
                ' first appear in the short date pattern: "dd.MM.yyyy" gives d=0, m=3 and y=6, so
                ' y is not first, and because d comes before m the result is 1.
                Select Case CType(Index, XlApplicationInternational)
                    Case XlApplicationInternational.xlDateOrder
                        Dim pattern = culture.DateTimeFormat.ShortDatePattern.ToLowerInvariant()
                        Dim d = pattern.IndexOf("d"c), m = pattern.IndexOf("m"c), y = pattern.IndexOf("y"c)
                        Return If(y < m AndAlso y < d, 2, If(d < m, 1, 0))
                    Case XlApplicationInternational.xlListSeparator : Return culture.TextInfo.ListSeparator
                    Case XlApplicationInternational.xlDecimalSeparator : Return culture.NumberFormat.NumberDecimalSeparator
                    Case XlApplicationInternational.xlThousandsSeparator : Return culture.NumberFormat.NumberGroupSeparator
                    Case Else : Throw Area.Failed("Unknown international setting " & CStr(Index))
                End Select
            End Get
        End Property

        ''' <summary>
        ''' In this stub, Quit only closes each workbook without saving and without a prompt,
        ''' whatever DisplayAlerts is set to, whereas Excel asks about unsaved workbooks when alerts
        ''' are on and then ends the application itself.
        ''' </summary>
        Public Sub Quit()
            For Each book In WorkbookList.ToList()
                book.Close(False)
            Next
        End Sub

        ' ---- activation and events ----

        Friend Sub ActivateWorkbook(book As Workbook)
            If _activeWorkbook Is book Then Return
            _activeWorkbook = book
            If EnableEvents Then
                RaiseEvent WorkbookActivate(book)
                RaiseEvent WindowActivate(book, book.Window)
            End If
        End Sub

        Friend Sub RemoveWorkbook(book As Workbook)
            WorkbookList.Remove(book)
            If _activeWorkbook IsNot book Then Return
            _activeWorkbook = Nothing
            If WorkbookList.Count > 0 Then ActivateWorkbook(WorkbookList.Last())
        End Sub

        Friend Sub OnSheetActivate(sheet As Worksheet)
            If EnableEvents Then RaiseEvent SheetActivate(sheet)
        End Sub

        Friend Sub OnSheetChange(sheet As Worksheet, target As Range)
            sheet.Workbook.Saved = False
            If Not EnableEvents Then Return
            RaiseEvent SheetChange(sheet, target)
            sheet.RaiseChange(target)
        End Sub

        Friend Sub OnSheetSelectionChange(sheet As Worksheet, target As Range)
            If EnableEvents Then RaiseEvent SheetSelectionChange(sheet, target)
            CommandBars.RaiseOnUpdate()
        End Sub

        Friend Sub OnWorkbookBeforeClose(book As Workbook, ByRef cancel As Boolean)
            If EnableEvents Then RaiseEvent WorkbookBeforeClose(book, cancel)
        End Sub
    End Class
End Namespace
