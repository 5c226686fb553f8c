' Host example: does Excel's part for an Excel add-in built on Add-in Express, over the Excel and
' Add-in Express stand-ins. It creates Excel, loads the add-in assembly and creates the add-in by
' its ProgId as Excel would, starts it in Excel's order (OnConnection, ribbon, workbook,
' OnStartupComplete) and shows the ribbon and the active sheet in a window. Steps given on the
' command line run unattended, so that a run can be repeated from a script.
'
'   ExcelHost.exe ADDIN-ASSEMBLY PROGID [WORKBOOK-FILE] [STEP...]
'
'   --open FILE               open a workbook file          --new             new workbook
'   --sheet NAME              activate a sheet              --select RANGE    select cells ("A2:A10")
'   --set CELL VALUE          type a value into a cell of the active sheet, as a user would
'   --click CAPTION           press a ribbon or command bar button by its caption
'   --pick DROPDOWN ITEM      pick an item, by caption, of a ribbon drop-down (by caption, screen
'                             tip or id)
'   --menu CAPTION            right-click the active cell and choose a context menu entry
'   --key SHORTCUT            press keys such as Ctrl+F2
'   --call METHOD [ARG...]    call a public method of the add-in (arguments up to the next --)
'   --answer BUTTON           answer the next dialog by the text of one of its buttons
'   --save [FILE]             save the active workbook (as FILE)
'   --print [SHEET]           print the sheet's non-empty cells, one "Sheet!A1<tab>text" a line
'   --names                   print the defined names     --ribbon          print the ribbon
'   --wait SECONDS            let the add-in work a while  --show            keep the window open
'
' With steps the program ends after the last one (exit code 1 when a step failed); without, the
' window stays until it is closed.
Imports System.Reflection
Imports Microsoft.VisualBasic.CompilerServices

Friend Module Program
    Friend ExcelApp As Excel.Application
    Friend AddinModule As AddinExpress.MSO.ADXAddinModule
    Friend Steps As New Queue(Of String())
    Friend Answers As New Queue(Of String)
    Friend KeepOpen As Boolean
    Friend Failures As Integer

    <STAThread>
    Public Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: ExcelHost.exe ADDIN-ASSEMBLY PROGID [WORKBOOK-FILE] [STEP...]")
            Return 2
        End If
        Application.EnableVisualStyles()
        ' No WindowsFormsSynchronizationContext on this thread: under Mono a WCF call's continuation is
        ' posted to it, and the UI thread, waiting for the call, would never run it.
        WindowsFormsSynchronizationContext.AutoInstall = False
        Dim workbookFile As String = Nothing
        Dim i = 2
        If i < args.Length AndAlso Not args(i).StartsWith("--") Then workbookFile = args(i) : i += 1
        Do While i < args.Length
            Dim stepArgs As New List(Of String) From {args(i)}
            i += 1
            Do While i < args.Length AndAlso Not args(i).StartsWith("--")
                stepArgs.Add(args(i)) : i += 1
            Loop
            If stepArgs(0) = "--show" Then KeepOpen = True Else Steps.Enqueue(stepArgs.ToArray())
        Loop

        ' Excel: the application, then its COM add-in, the class registered under the ProgId in the
        ' add-in's assembly (a class without ProgId is registered under its full name).
        Dim excelType = GetType(Excel.Application)
        ExcelApp = CType(Activator.CreateInstance(excelType), Excel.Application)
        Dim addinType = Assembly.LoadFrom(args(0)).GetTypes().FirstOrDefault(
            Function(t) String.Equals(If(CType(Attribute.GetCustomAttribute(t, GetType(Runtime.InteropServices.ProgIdAttribute)), Runtime.InteropServices.ProgIdAttribute)?.Value, t.FullName), args(1), StringComparison.OrdinalIgnoreCase))
        If addinType Is Nothing Then
            Console.Error.WriteLine("no class with ProgId " & args(1) & " in " & args(0))
            Return 2
        End If
        AddinModule = CType(Activator.CreateInstance(addinType), AddinExpress.MSO.ADXAddinModule)

        Dim window As New HostForm()
        ExcelApp.Hwnd = window.Handle.ToInt32()
        ExcelApp.Visible = True
        AddinModule.OnConnection(ExcelApp)
        AddinModule.OnRibbonCreate("Microsoft.Excel.Workbook")
        If workbookFile Is Nothing Then ExcelApp.Workbooks.Add() Else ExcelApp.Workbooks.Open(workbookFile)
        AddinModule.OnStartupComplete()
        window.RefreshAll()
        Application.Run(window)
        Return If(Failures > 0, 1, 0)
    End Function

    ''' <summary>Runs one step; False when it could not be done.</summary>
    Friend Function RunStep(stepArgs As String(), window As HostForm) As Boolean
        Dim arg = Function(n As Integer) If(n < stepArgs.Length, stepArgs(n), Nothing)
        Select Case stepArgs(0)
            Case "--open" : ExcelApp.Workbooks.Open(arg(1))
            Case "--new" : ExcelApp.Workbooks.Add()
            Case "--sheet" : CType(ExcelApp.ActiveWorkbook.Sheets(arg(1)), Excel.Worksheet).Activate()
            Case "--select" : CType(ExcelApp.ActiveSheet, Excel.Worksheet).Range(arg(1)).Select()
            Case "--set"
                Dim cell = CType(ExcelApp.ActiveSheet, Excel.Worksheet).Range(arg(1))
                Dim rejected = CType(ExcelApp.ActiveSheet, Excel.Worksheet).TypeIntoCell(cell.Row, cell.Column, If(arg(2), ""))
                If rejected IsNot Nothing Then Console.WriteLine("rejected: " & rejected) : Return False
            Case "--click" : Return window.ClickControl(arg(1))
            Case "--pick" : Return window.PickItem(arg(1), arg(2))
            Case "--menu" : Return window.ChooseContextMenu(ExcelApp.ActiveCell, arg(1))
            Case "--key" : Return AddinModule.ProcessShortcut(arg(1))
            Case "--call"
                Dim result = Interaction.CallByName(AddinModule, arg(1), CallType.Method, stepArgs.Skip(2).Cast(Of Object).ToArray())
                PrintResult(result)
            Case "--answer" : Answers.Enqueue(arg(1))
            Case "--save"
                If arg(1) Is Nothing Then ExcelApp.ActiveWorkbook.Save() Else ExcelApp.ActiveWorkbook.SaveAs(arg(1))
            Case "--print"
                Dim sheet = CType(If(arg(1) Is Nothing, ExcelApp.ActiveSheet, ExcelApp.ActiveWorkbook.Sheets(arg(1))), Excel.Worksheet)
                For Each cell As Excel.Range In sheet.UsedRange.Cells
                    Dim text = CStr(cell.Text)
                    If text <> "" Then Console.WriteLine(sheet.Name & "!" & cell.Address(False, False) & vbTab & text)
                Next
            Case "--names"
                For Each nm As Excel.Name In ExcelApp.Names
                    Console.WriteLine(nm.Name & vbTab & CStr(nm.RefersTo))
                Next
            Case "--ribbon" : window.PrintRibbon()
            Case Else
                Console.WriteLine("unknown step " & stepArgs(0))
                Return False
        End Select
        Return True
    End Function

    Private Sub PrintResult(result As Object)
        If result Is Nothing Then Return
        If TypeOf result Is Collection Then
            For Each item In CType(result, Collection)
                Console.WriteLine("result: " & CStr(NewLateBinding.LateGet(item, Nothing, "MessageID", {}, Nothing, Nothing, Nothing)) & vbTab &
                                  CStr(NewLateBinding.LateGet(item, Nothing, "Description", {}, Nothing, Nothing, Nothing)))
            Next
        Else
            Console.WriteLine("result: " & result.ToString())
        End If
    End Sub
End Module
