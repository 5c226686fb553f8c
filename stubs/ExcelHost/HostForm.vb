' Host example: the window. At the top the add-in's command bars (as menus) and ribbon tabs (as
' buttons and drop-downs), in the middle the active sheet as a grid (type into a cell, select,
' right-click for the context menu, Ctrl+F2 and other shortcuts go to the add-in), at the bottom
' the sheet tabs and Excel's status bar. Steps from the command line run from a timer, and a
' second timer answers dialogs from the --answer queue.
Imports System.Drawing
Imports AddinExpress.MSO

Friend Class HostForm
    Inherits Form

    ''' <summary>
    ''' The grid covers only rows 1 to 200 and columns A to Z, while an Excel worksheet has
    ''' 1,048,576 rows and 16,384 columns, so a selection or active cell outside that range is not
    ''' shown in the grid.
    ''' </summary>
    Private Const GridRows As Integer = 200, GridColumns As Integer = 26
    Private ReadOnly _menus As New MenuStrip With {.Dock = DockStyle.Top}
    Private ReadOnly _ribbon As New TabControl With {.Dock = DockStyle.Top, .Height = 110}
    Private ReadOnly _grid As New DataGridView With {.Dock = DockStyle.Fill, .VirtualMode = True, .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False, .RowCount = 0, .SelectionMode = DataGridViewSelectionMode.CellSelect}
    Private ReadOnly _sheets As New ToolStrip With {.Dock = DockStyle.Bottom}
    Private ReadOnly _status As New StatusStrip With {.Dock = DockStyle.Bottom}
    Private ReadOnly _statusText As New ToolStripStatusLabel("Ready")
    Private ReadOnly _stepTimer As New Timer With {.Interval = 100}
    Private ReadOnly _dialogTimer As New Timer With {.Interval = 250}
    Private _ribbonState As String = ""
    Private _running As Boolean
    Private _syncing As Boolean
    Private _waitUntil As Date
    Private _dialogSeen As Date

    Public Sub New()
        Text = "Excel host"
        Size = New Size(1200, 800)
        _grid.ColumnCount = GridColumns
        For c = 1 To GridColumns
            _grid.Columns(c - 1).HeaderText = ColumnName(c)
            _grid.Columns(c - 1).SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        _grid.RowCount = GridRows
        _status.Items.Add(_statusText)
        Controls.Add(_grid)
        Controls.Add(_sheets)
        Controls.Add(_status)
        Controls.Add(_ribbon)
        Controls.Add(_menus)
        AddHandler _grid.CellValueNeeded, AddressOf OnCellValueNeeded
        AddHandler _grid.CellValuePushed, AddressOf OnCellValuePushed
        AddHandler _grid.CellBeginEdit, Sub() ExcelApp.CellEditMode = True
        AddHandler _grid.CellEndEdit, Sub() ExcelApp.CellEditMode = False
        AddHandler _grid.CellFormatting, AddressOf OnCellFormatting
        AddHandler _grid.SelectionChanged, AddressOf OnGridSelectionChanged
        AddHandler _grid.CellMouseDown, AddressOf OnCellMouseDown
        AddHandler _grid.KeyDown, AddressOf OnGridKeyDown
        AddHandler _grid.RowPostPaint, Sub(s, e) e.Graphics.DrawString((e.RowIndex + 1).ToString(), _grid.Font, Brushes.Black, e.RowBounds.Left + 4, e.RowBounds.Top + 4)
        AddHandler _stepTimer.Tick, AddressOf OnStepTick
        AddHandler _dialogTimer.Tick, AddressOf OnDialogTick
        _stepTimer.Start()
        _dialogTimer.Start()
    End Sub

    Private ReadOnly Property Sheet As Excel.Worksheet
        Get
            Return CType(ExcelApp.ActiveSheet, Excel.Worksheet)
        End Get
    End Property

    ' ---- steps and dialogs ----

    Private Sub OnStepTick(sender As Object, e As EventArgs)
        If _running OrElse Date.Now < _waitUntil Then Return
        If Steps.Count = 0 Then
            _stepTimer.Stop()
            If Not KeepOpen AndAlso Environment.GetCommandLineArgs().Any(Function(a) a.StartsWith("--")) Then Close()
            Return
        End If
        Dim stepArgs = Steps.Dequeue()
        Console.WriteLine("> " & String.Join(" ", stepArgs))
        _running = True
        Try
            If stepArgs(0) = "--wait" Then
                _waitUntil = Date.Now.AddSeconds(Double.Parse(stepArgs(1), Globalization.CultureInfo.InvariantCulture))
            ElseIf Not RunStep(stepArgs, Me) Then
                Console.WriteLine("step failed: " & String.Join(" ", stepArgs))
                Failures += 1
            End If
        Catch ex As Exception
            Console.WriteLine("step failed: " & ex.ToString())
            Failures += 1
        Finally
            _running = False
        End Try
        RefreshAll()
    End Sub

    ''' <summary>Answers an open dialog with the next --answer; in an unattended run a dialog
    ''' nobody answers is closed after ten seconds.</summary>
    Private Sub OnDialogTick(sender As Object, e As EventArgs)
        ' The add-in may change its ribbon or the status bar from background work too.
        RefreshRibbon()
        _statusText.Text = If(TypeOf ExcelApp.StatusBar Is String, CStr(ExcelApp.StatusBar), "Ready")
        Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot Me AndAlso f.Modal AndAlso f.Visible)
        If dialog Is Nothing Then _dialogSeen = Date.MinValue : Return
        If _dialogSeen = Date.MinValue Then
            _dialogSeen = Date.Now
            Console.WriteLine("dialog: " & dialog.Text & ": " & DialogMessage(dialog))
        End If
        Dim buttons = AllControls(dialog).OfType(Of Button)().ToList()
        If Answers.Count > 0 Then
            Dim answer = Answers.Peek()
            Dim button = buttons.FirstOrDefault(Function(b) String.Equals(b.Text.Replace("&", ""), answer, StringComparison.OrdinalIgnoreCase))
            If button Is Nothing Then Return
            Answers.Dequeue()
            Console.WriteLine("answered: " & answer)
            _dialogSeen = Date.MinValue
            button.PerformClick()
        ElseIf Not KeepOpen AndAlso Steps.Count + If(_running, 1, 0) > 0 AndAlso Date.Now > _dialogSeen.AddSeconds(10) Then
            Console.WriteLine("dialog not answered, closed: " & dialog.Text)
            Failures += 1
            _dialogSeen = Date.MinValue
            dialog.Close()
        End If
    End Sub

    Private Shared Function AllControls(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    Private Shared Function DialogMessage(dialog As Form) As String
        Dim texts = AllControls(dialog).Where(Function(c) TypeOf c Is Label OrElse TypeOf c Is TextBox).Select(Function(c) c.Text).ToList()
        ' The message box draws its text itself and keeps it in a field.
        Dim field = dialog.GetType().GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).FirstOrDefault(Function(f) f.FieldType Is GetType(String) AndAlso f.Name.Contains("text"))
        If field IsNot Nothing Then texts.Add(CStr(field.GetValue(dialog)))
        Return String.Join(" ", texts.Where(Function(t) Not String.IsNullOrEmpty(t))).Replace(vbCrLf, " ").Replace(vbLf, " ")
    End Function

    ' ---- ribbon, command bars and context menu ----

    Private Function Tabs() As List(Of ADXRibbonTab)
        Return AddinModule.ComponentsOf(Of ADXRibbonTab)().Where(Function(t) t.Visible).ToList()
    End Function

    Private Function RibbonControls() As IEnumerable(Of ADXRibbonControl)
        Return Tabs().SelectMany(Function(t) t.Controls.Where(Function(g) g.Visible).SelectMany(Function(g) If(TryCast(g, ADXRibbonGroup)?.Controls, New ADXRibbonControls())).Where(Function(c) c.Visible))
    End Function

    Private Function CommandBarButtons(controls As IEnumerable(Of ADXCommandBarControl)) As IEnumerable(Of ADXCommandBarButton)
        Return controls.Where(Function(c) c.Visible).SelectMany(Function(c) If(TypeOf c Is ADXCommandBarPopup, CommandBarButtons(CType(c, ADXCommandBarPopup).Controls), {c}.OfType(Of ADXCommandBarButton)()))
    End Function

    Private Function Bars() As List(Of ADXCommandBar)
        Return AddinModule.ComponentsOf(Of ADXCommandBar)().Where(Function(b) Not TypeOf b Is ADXContextMenu AndAlso b.Visible).ToList()
    End Function

    Friend Function ClickControl(caption As String) As Boolean
        Dim button = RibbonControls().OfType(Of ADXRibbonButton)().FirstOrDefault(Function(b) Matches(b.Caption, caption))
        If button IsNot Nothing Then
            If Not button.Enabled Then Return False
            button.PerformClick()
            Return True
        End If
        Dim barButton = CommandBarButtons(Bars().SelectMany(Function(b) b.Controls)).FirstOrDefault(Function(b) Matches(b.Caption, caption))
        If barButton Is Nothing OrElse Not barButton.Enabled Then Return False
        barButton.PerformClick()
        Return True
    End Function

    Friend Function PickItem(dropDown As String, item As String) As Boolean
        Dim found = RibbonControls().OfType(Of ADXRibbonCustomDropDown)().FirstOrDefault(Function(d) Matches(d.Caption, dropDown) OrElse Matches(d.ScreenTip, dropDown) OrElse d.Id = dropDown)
        If found Is Nothing OrElse Not found.Enabled Then Return False
        Dim index = found.Items.ToList().FindIndex(Function(x) Matches(x.Caption, item))
        If index < 0 Then Return False
        found.SelectItem(index)
        Return True
    End Function

    Private Shared Function Matches(text As String, wanted As String) As Boolean
        Return String.Equals(If(text, "").Replace("&", ""), If(wanted, "").Replace("&", ""), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>The right-click: Excel raises SheetBeforeRightClick, then shows the cell menu
    ''' (the add-in's context menu entries, then Excel's "Cell" bar) unless it was cancelled.</summary>
    Private Function ContextMenuEntries(target As Excel.Range) As List(Of Tuple(Of String, Boolean, Action))
        Dim entries As New List(Of Tuple(Of String, Boolean, Action))
        If ExcelApp.UserRightClick(target) Then Return entries
        For Each adxMenu In AddinModule.ComponentsOf(Of ADXContextMenu)().Where(Function(m) m.Visible AndAlso m.CommandBarName = "Cell")
            ' Disabled entries are left out of the menu, both the add-in's and those of the Cell
            ' bar below, where Excel shows them greyed.
            For Each b In CommandBarButtons(adxMenu.Controls).Where(Function(x) x.Enabled)
                Dim button = b
                entries.Add(Tuple.Create(button.Caption, button.BeginGroup, New Action(AddressOf button.PerformClick)))
            Next
        Next
        For Each control As Microsoft.Office.Core.CommandBarControl In ExcelApp.CommandBars("Cell").Controls
            Dim c = control
            If c.Visible AndAlso c.Enabled Then entries.Add(Tuple.Create(c.Caption, c.BeginGroup, New Action(AddressOf c.Execute)))
        Next
        Return entries
    End Function

    Friend Function ChooseContextMenu(target As Excel.Range, caption As String) As Boolean
        Dim entry = ContextMenuEntries(target).FirstOrDefault(Function(x) Matches(x.Item1, caption))
        If entry Is Nothing Then Return False
        AddinModule.Run(entry.Item3)
        Return True
    End Function

    Friend Sub PrintRibbon()
        For Each bar In Bars()
            Console.WriteLine("bar " & bar.CommandBarName)
            For Each b In CommandBarButtons(bar.Controls)
                Console.WriteLine("  button " & b.Caption & If(b.Enabled, "", " (disabled)"))
            Next
        Next
        For Each t In Tabs()
            Console.WriteLine("tab " & t.Caption)
            For Each g In t.Controls.Where(Function(x) x.Visible)
                Console.WriteLine("  group " & g.Caption)
                For Each c In If(TryCast(g, ADXRibbonGroup)?.Controls, New ADXRibbonControls()).Where(Function(x) x.Visible)
                    Dim items = If(TryCast(c, ADXRibbonCustomDropDown)?.Items.Select(Function(x) x.Caption), Enumerable.Empty(Of String)())
                    Console.WriteLine("    " & c.GetType().Name.Replace("ADXRibbon", "").ToLowerInvariant() & " " & If(c.Caption <> "", c.Caption, c.ScreenTip) &
                                      If(c.Enabled, "", " (disabled)") & If(items.Any(), ": " & String.Join(", ", items), ""))
                Next
            Next
        Next
    End Sub

    ''' <summary>Rebuilds the ribbon and menus when the add-in changed them.</summary>
    Private Sub RefreshRibbon()
        Dim state = String.Join("|", RibbonControls().Select(Function(c) c.Id & c.Caption & c.Enabled & TryCast(c, ADXRibbonCustomDropDown)?.SelectedItemId & String.Join(",", If(TryCast(c, ADXRibbonCustomDropDown)?.Items.Select(Function(x) x.Caption), {})))) &
                    String.Join("|", Tabs().Select(Function(t) t.Caption & String.Join(",", t.Controls.Select(Function(g) g.Caption & g.Visible)))) &
                    String.Join("|", CommandBarButtons(Bars().SelectMany(Function(b) b.Controls)).Select(Function(b) b.Caption & b.Enabled))
        If state = _ribbonState Then Return
        _ribbonState = state
        _ribbon.TabPages.Clear()
        For Each t In Tabs()
            Dim page As New TabPage(t.Caption)
            Dim row As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .WrapContents = False, .AutoScroll = True}
            For Each g In t.Controls.OfType(Of ADXRibbonGroup)().Where(Function(x) x.Visible)
                Dim box As New GroupBox With {.Text = g.Caption, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink}
                Dim inner As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoSize = True, .FlowDirection = FlowDirection.TopDown, .WrapContents = True, .MaximumSize = New Size(0, 70)}
                For Each c In g.Controls.Where(Function(x) x.Visible)
                    Dim control = c
                    ' Only a group's visible buttons and drop-downs get a control here, and other
                    ' ribbon control types are skipped. A button shows neither its image nor, for
                    ' a toggle button, its pressed state, unlike Excel's ribbon.
                    If TypeOf control Is ADXRibbonButton Then
                        Dim b As New Button With {.Text = control.Caption, .AutoSize = True, .Enabled = control.Enabled}
                        AddHandler b.Click, Sub()
                                                 CType(control, ADXRibbonButton).PerformClick()
                                                 RefreshAll()
                                             End Sub
                        inner.Controls.Add(b)
                    ElseIf TypeOf control Is ADXRibbonCustomDropDown Then
                        Dim d = CType(control, ADXRibbonCustomDropDown)
                        Dim combo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 160, .Enabled = d.Enabled}
                        combo.Items.AddRange(d.Items.Select(Function(x) CObj(x.Caption)).ToArray())
                        combo.SelectedIndex = d.Items.ToList().FindIndex(Function(x) x.Id = d.SelectedItemId)
                        AddHandler combo.SelectionChangeCommitted, Sub()
                                                                       d.SelectItem(combo.SelectedIndex)
                                                                       RefreshAll()
                                                                   End Sub
                        inner.Controls.Add(combo)
                    End If
                Next
                box.Controls.Add(inner)
                row.Controls.Add(box)
            Next
            page.Controls.Add(row)
            _ribbon.TabPages.Add(page)
        Next
        ' Every visible command bar except the context menus is merged into this one menu strip,
        ' where Excel's ribbon shows an add-in's command bars on its Add-ins tab.
        _menus.Items.Clear()
        For Each bar In Bars()
            AddMenuItems(_menus.Items, bar.Controls)
        Next
    End Sub

    Private Sub AddMenuItems(items As ToolStripItemCollection, controls As IEnumerable(Of ADXCommandBarControl))
        For Each c In controls.Where(Function(x) x.Visible)
            Dim control = c
            If control.BeginGroup AndAlso items.Count > 0 Then items.Add(New ToolStripSeparator())
            Dim item As New ToolStripMenuItem(control.Caption) With {.Enabled = control.Enabled}
            If TypeOf control Is ADXCommandBarPopup Then
                AddMenuItems(item.DropDownItems, CType(control, ADXCommandBarPopup).Controls)
            ElseIf TypeOf control Is ADXCommandBarButton Then
                AddHandler item.Click, Sub()
                                           CType(control, ADXCommandBarButton).PerformClick()
                                           RefreshAll()
                                       End Sub
            End If
            items.Add(item)
        Next
    End Sub

    ' ---- the sheet ----

    Friend Sub RefreshAll()
        RefreshRibbon()
        _sheets.Items.Clear()
        If ExcelApp.ActiveWorkbook IsNot Nothing Then
            Text = ExcelApp.ActiveWorkbook.Name & " - Excel host"
            For Each s As Excel.Worksheet In ExcelApp.ActiveWorkbook.Sheets
                Dim ws = s
                Dim tab As New ToolStripButton(ws.Name) With {.Checked = ws Is Sheet}
                AddHandler tab.Click, Sub()
                                          AddinModule.Run(AddressOf ws.Activate)
                                          RefreshAll()
                                      End Sub
                _sheets.Items.Add(tab)
            Next
            SyncGridSelection()
        End If
        _statusText.Text = If(TypeOf ExcelApp.StatusBar Is String, CStr(ExcelApp.StatusBar), "Ready")
        _status.Visible = ExcelApp.DisplayStatusBar
        _grid.Invalidate()
    End Sub

    Private Sub OnCellValueNeeded(sender As Object, e As DataGridViewCellValueEventArgs)
        If Sheet IsNot Nothing Then e.Value = CType(Sheet.Cells(e.RowIndex + 1, e.ColumnIndex + 1), Excel.Range).Text
    End Sub

    ''' <summary>
    ''' Only a cell's fill colour and bold font are drawn; Excel's other formatting, such as font
    ''' colour, italics or borders, is not shown. A fill of 16777215 leaves the grid's own
    ''' background.
    ''' </summary>
    Private Sub OnCellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
        If Sheet Is Nothing OrElse e.RowIndex < 0 Then Return
        Dim cell = CType(Sheet.Cells(e.RowIndex + 1, e.ColumnIndex + 1), Excel.Range)
        Dim fill = CDbl(cell.Interior.Color)
        If fill <> 16777215 Then e.CellStyle.BackColor = ColorTranslator.FromOle(CInt(fill))
        If CBool(cell.Font.Bold) Then e.CellStyle.Font = New Font(_grid.Font, FontStyle.Bold)
    End Sub

    Private Sub OnCellValuePushed(sender As Object, e As DataGridViewCellValueEventArgs)
        AddinModule.Run(Sub()
                            Try
                                Dim rejected = Sheet.TypeIntoCell(e.RowIndex + 1, e.ColumnIndex + 1, If(e.Value Is Nothing, "", e.Value.ToString()))
                                If rejected IsNot Nothing Then MessageBox.Show(rejected, "Microsoft Excel")
                            Catch ex As Runtime.InteropServices.COMException
                                MessageBox.Show(ex.Message, "Microsoft Excel")
                            End Try
                        End Sub)
        BeginInvoke(New Action(AddressOf RefreshAll))
    End Sub

    ''' <summary>The grid's selection becomes the sheet's (one area, or one area a cell for a
    ''' scattered selection), with the grid's current cell as the active cell.</summary>
    Private Sub OnGridSelectionChanged(sender As Object, e As EventArgs)
        If _syncing OrElse Sheet Is Nothing OrElse _grid.SelectedCells.Count = 0 Then Return
        Dim cells = _grid.SelectedCells.Cast(Of DataGridViewCell)().ToList()
        Dim r1 = cells.Min(Function(c) c.RowIndex), r2 = cells.Max(Function(c) c.RowIndex)
        Dim c1 = cells.Min(Function(c) c.ColumnIndex), c2 = cells.Max(Function(c) c.ColumnIndex)
        ' A selection that is not one rectangle becomes a list of single cells: A1:A2 with C1:C2
        ' gives four addresses such as "A1,A2,C1,C2", where Excel would keep the two areas.
        Dim address = If(cells.Count = (r2 - r1 + 1) * (c2 - c1 + 1),
                         CellName(r1, c1) & ":" & CellName(r2, c2),
                         String.Join(",", cells.Select(Function(c) CellName(c.RowIndex, c.ColumnIndex))))
        Dim current = _grid.CurrentCell
        Dim selection = TryCast(ExcelApp.Selection, Excel.Range), active = ExcelApp.ActiveCell
        If selection IsNot Nothing AndAlso current IsNot Nothing AndAlso selection.Address(False, False) = Sheet.Range(address).Address(False, False) AndAlso
            active.Row = current.RowIndex + 1 AndAlso active.Column = current.ColumnIndex + 1 Then Return
        AddinModule.Run(Sub()
                            Sheet.Range(address).Select()
                            If current IsNot Nothing Then Sheet.Range(CellName(current.RowIndex, current.ColumnIndex)).Activate()
                        End Sub)
    End Sub

    Private Shared Function CellName(row As Integer, column As Integer) As String
        Return ColumnName(column + 1) & (row + 1)
    End Function

    Private Shared Function ColumnName(column As Integer) As String
        Dim name = ""
        Do While column > 0
            name = ChrW(65 + (column - 1) Mod 26) & name
            column = (column - 1) \ 26
        Loop
        Return name
    End Function

    ''' <summary>Shows the sheet's selection and active cell in the grid.</summary>
    Private Sub SyncGridSelection()
        Dim selection = TryCast(ExcelApp.Selection, Excel.Range), active = ExcelApp.ActiveCell
        If selection Is Nothing OrElse active Is Nothing OrElse active.Row > GridRows OrElse active.Column > GridColumns Then Return
        _syncing = True
        Try
            _grid.CurrentCell = _grid(active.Column - 1, active.Row - 1)
            _grid.ClearSelection()
            For Each area As Excel.Range In selection.Areas
                For r = area.Row To Math.Min(area.Row + area.Rows.Count - 1, GridRows)
                    For c = area.Column To Math.Min(area.Column + area.Columns.Count - 1, GridColumns)
                        _grid(c - 1, r - 1).Selected = True
                    Next
                Next
            Next
        Finally
            _syncing = False
        End Try
    End Sub

    Private Sub OnCellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs)
        If e.Button <> MouseButtons.Right OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
        If Not _grid(e.ColumnIndex, e.RowIndex).Selected Then _grid.CurrentCell = _grid(e.ColumnIndex, e.RowIndex)
        Dim cellMenu As New ContextMenuStrip()
        Dim target = TryCast(ExcelApp.Selection, Excel.Range)
        For Each entry In ContextMenuEntries(target)
            Dim action = entry.Item3
            If entry.Item2 AndAlso cellMenu.Items.Count > 0 Then cellMenu.Items.Add(New ToolStripSeparator())
            cellMenu.Items.Add(entry.Item1.Replace("&", ""), Nothing, Sub()
                                                                    AddinModule.Run(action)
                                                                    RefreshAll()
                                                                End Sub)
        Next
        If cellMenu.Items.Count > 0 Then cellMenu.Show(_grid, _grid.PointToClient(Cursor.Position))
    End Sub

    ''' <summary>Key combinations with Ctrl, Alt or Shift, and function keys, go to the add-in's
    ''' keyboard shortcuts first.</summary>
    Private Sub OnGridKeyDown(sender As Object, e As KeyEventArgs)
        If e.Modifiers = Keys.None AndAlso Not (e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F24) Then Return
        Dim parts As New List(Of String)
        If e.Control Then parts.Add("Ctrl")
        If e.Alt Then parts.Add("Alt")
        If e.Shift Then parts.Add("Shift")
        parts.Add(e.KeyCode.ToString())
        If AddinModule.ProcessShortcut(String.Join("+", parts)) Then
            e.Handled = True
            RefreshAll()
        End If
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        AddinModule.OnBeginShutdown()
        ' Each open workbook is closed without saving and without the save prompt Excel gives for
        ' a changed workbook. This happens between the add-in's begin-shutdown and disconnection
        ' calls.
        For Each book In ExcelApp.Workbooks.Cast(Of Excel.Workbook)().ToList()
            book.Close(False)
        Next
        AddinModule.OnDisconnection()
        MyBase.OnFormClosed(e)
    End Sub
End Class
