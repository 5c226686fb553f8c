' Collects the options for a budget download or analyser run and, on OK, writes them into
' BudgetDownloadView and ConditionsList. The options are twelve budget codes, a YTD period,
' posting code, cost centre and account code ranges, a posting code type and up to three analyser
' conditions. The caller must set the public properties before the form loads, because Form_Load
' and LoadRangeDropDowns read them. Load builds the combos, sets which inputs are visible,
' restores saved control values from My.Settings and then loads the range dropdowns once. OK saves
' every input control's value back to My.Settings as XML, keyed by control name.
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Prilelia.API.Types.MetaData
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Forms
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals
Imports Prilelia.IxleVo.Finance.Types.GL
Imports C1.Win.C1List
Imports C1.Win.C1Input
Imports Condition = Prilelia.Excelerator.MetaData.Condition
Friend Class frmDownload
    ''' <summary>
    ''' Value handed back by InternalShowMe once the modal dialog closes.
    ''' </summary>
    Private result As Boolean = False

    ''' <summary>
    ''' Raised in LoadRangeDropDowns just before the code lists are bound, so handlers run
    ''' synchronously and can fill PostingCodeList, CostCentreCodeList and AccountCodeList first.
    ''' </summary>
    Public Event LoadDropdowns()
    Private Const NUM_BUDGETS As Short = 20

    ''' <summary>
    ''' Number of analyser condition rows; their controls are named TDBCField0..2, TDBCCondition0..2
    ''' and TDBNCondValue0..2.
    ''' </summary>
    Private Const NUMBER_CONDITIONS As Short = 3

    ''' <summary>
    ''' Must be set before the form loads, since Form_Load writes OKSelected and reads YTDPeriod on
    ''' it.
    ''' </summary>
    Property BudgetDownloadView As BudgetDownloadView
    Public Property ExcelMetaData As Types.MetaData.ExcelMetaDataDTO
    Public Property ConditionsList As List(Of Condition)
    Public Property BudgetCodes As List(Of BudgetActuals.BudgetBrowseDTO)
    Public Property PeriodList As List(Of String)
    Public Property MultiSheetMode As Boolean
    Public Property IsAnalyser As Boolean
    Public Property CostCentreCodeList As List(Of CostCentreDownloadDTO)
    Public Property ShowDropDowns As Boolean
    Public Property UsingCostCentres As Boolean
    Public Property PostingCodeList As List(Of PostingCodeDownloadDTO)
    Public Property AccountCodeList As List(Of AccountCodeDownloadDTO)
    ''' <summary>
    ''' Plain code strings for the twelve budget combos; GetBudgetList reads it only the first time
    ''' it is called.
    ''' </summary>
    Public Property BudgetCodeList As List(Of String)
    Public Property AllowUseSpreadsheetPostingCodes As Boolean
    ''' <summary>
    ''' Reflects the checkbox only after OK; until then it keeps its previous value.
    ''' </summary>
    Public ReadOnly Property UseSpreadsheetPostingCodes As Boolean
        Get
            Return m_UseSpreadsheetPostingCodes
        End Get
    End Property
    Private m_UseSpreadsheetPostingCodes As Boolean


    ''' <summary>
    ''' Reset in Form_Load so LoadRangeDropDowns does its work at most once per load, although
    ''' EnabledRangeInput, Form_Load and checkbox clicks may all call it.
    ''' </summary>
    Private _dropDownsLoaded As Boolean

    ''' <summary>
    ''' loadRanges is True only when not in multi-sheet mode and the spreadsheet posting code box is
    ''' unchecked; for example, MultiSheetMode True gives False whatever the checkbox says.
    ''' </summary>
    Private Sub EnabledRangeInput()

        Try
            Me.fraOptions.Visible = True

            Dim loadRanges As Boolean = If(Me.MultiSheetMode, False, Not Me.chkUsePCsOnSpreadsheet.Checked)

            If loadRanges Then

                ' The dropdowns load before the cost centre frame is shown; later calls return at
                ' once because of the _dropDownsLoaded guard.
                Me.LoadRangeDropDowns()

                If UsingCostCentres Then
                    Me.fraCostCentreRanges.Visible = True

                Else
                    Me.fraCostCentreRanges.Visible = False
                End If


            Else
                ' This branch runs only when loadRanges is False, so bShowDropdowns is always True
                ' here: the combos are made visible and the text boxes hidden, while the range
                ' frame is hidden below.
                Dim bShowDropdowns As Boolean = Not loadRanges
                SetShowDropdowns(bShowDropdowns)

            End If

            ' The conditions frame depends only on analyser mode, not on the range choice.
            Me.fraConditions.Visible = Me.IsAnalyser
            Me.fraRanges.Visible = loadRanges
            Me.fraRanges.Enabled = loadRanges
            Me.LblEndRng.Visible = loadRanges
            Me.LblStRng.Visible = loadRanges

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Private Sub frmDownload_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
    End Sub


    ''' <summary>
    ''' PeriodList and BudgetCodeList must not be Nothing, because a For Each over Nothing throws;
    ''' any such error is shown by the catch and the form still opens.
    ''' </summary>
    Private Sub Form_Load(eventSender As System.Object, eventArgs As System.EventArgs) Handles MyBase.Load
        Try

            ' Starts as False so that any close other than through OK reports that OK was not
            ' chosen.
            Me.BudgetDownloadView.OKSelected = False

            _dropDownsLoaded = False

            If Not Me.AllowUseSpreadsheetPostingCodes Then
                Me.chkUsePCsOnSpreadsheet.Checked = False
                Me.chkUsePCsOnSpreadsheet.Enabled = False
            End If

            Me.Text = lblTitle.Text

            ' Each of the twelve combos gets its own copy of the cached budget table.
            SetUpBudgetCombo(TDBCBudgetCode_1)
            SetUpBudgetCombo(TDBCBudgetCode_2)
            SetUpBudgetCombo(TDBCBudgetCode_3)
            SetUpBudgetCombo(TDBCBudgetCode_4)
            SetUpBudgetCombo(TDBCBudgetCode_5)
            SetUpBudgetCombo(TDBCBudgetCode_6)
            SetUpBudgetCombo(TDBCBudgetCode_7)
            SetUpBudgetCombo(TDBCBudgetCode_8)
            SetUpBudgetCombo(TDBCBudgetCode_9)
            SetUpBudgetCombo(TDBCBudgetCode_10)
            SetUpBudgetCombo(TDBCBudgetCode_11)
            SetUpBudgetCombo(TDBCBudgetCode_12)

            Dim selectedPeriod As String = String.Empty
            With Me.TDBCPeriodNumber
                .ClearItems()
                .ColumnHeaders = False
                .DataMode = DataModeEnum.AddItem

                ' selectedPeriod becomes YTDPeriod only if that value is one of the listed
                ' periods; otherwise the combo text is left empty.
                For Each item As String In Me.PeriodList
                    Me.TDBCPeriodNumber.AddItem(item)

                    If Not String.IsNullOrWhiteSpace(Me.BudgetDownloadView.YTDPeriod) AndAlso Me.BudgetDownloadView.YTDPeriod = item Then
                        selectedPeriod = BudgetDownloadView.YTDPeriod
                    End If
                Next

                .SelectedText = selectedPeriod
                .DropDownWidth = 100
                .Text = selectedPeriod
            End With

            If Me.IsAnalyser Then
                Me.Text = "Analyser"

            End If

            If Me.MultiSheetMode Then

                Me.chkUsePCsOnSpreadsheet.Enabled = False


            End If


            ' The first call applies the current checkbox state. SetDefaults may then restore the
            ' checkbox and other values, and the second call applies the restored state. Saved
            ' text for controls outside fraRanges and fraCostCentreRanges can overwrite the period
            ' text set above.
            EnabledRangeInput()


            SetDefaults()

            EnabledRangeInput()

            ' Does work only if neither EnabledRangeInput call loaded the dropdowns, which is the
            ' case when loadRanges was False both times.
            Me.LoadRangeDropDowns()


        Catch ex As Exception
            Dim x As New ErrorMessageDisplay
            x.Display(ex)
        End Try

    End Sub

    Private Sub SetUpBudgetCombo(ByRef tdbcBudget As C1.Win.C1List.C1Combo)

        Try

            With tdbcBudget
                .DataSource = GetBudgetList()
                .DisplayMember = "Code"
                .DropDownWidth = 300
                .ItemHeight = 20
            End With

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private _BudgetListTable As DataTable

    ''' <summary>
    ''' Builds the table once from BudgetCodeList, trimming each code, and returns a Copy so no two
    ''' combos are bound to the same instance. For example, {" B1 ", "B2"} gives rows "B1" and "B2",
    ''' and an empty list gives an empty table. Later changes to BudgetCodeList are not picked up.
    ''' </summary>
    Private Function GetBudgetList() As DataTable

        If _BudgetListTable Is Nothing Then

            _BudgetListTable = New DataTable
            _BudgetListTable.Columns.Add(New DataColumn("Code"))

            For Each code As String In Me.BudgetCodeList
                Dim dr As DataRow = _BudgetListTable.NewRow()
                dr("Code") = code.Trim()
                _BudgetListTable.Rows.Add(dr)
            Next

        End If

        Return _BudgetListTable.Copy
    End Function



    ''' <summary>
    ''' Exactly one control of each start/end pair is visible afterwards; CmdOk_Click relies on this
    ''' to decide whether to read the combo or the text box.
    ''' </summary>
    Private Sub SetShowDropdowns(ByRef bShow As Boolean)
        TDBCStartPostingCode.Visible = bShow
        TDBCEndPostingCode.Visible = bShow
        Me.txtStartPostingCode.Visible = Not bShow
        Me.txtEndPostingCode.Visible = Not bShow

        tdbcStartAccountCode.Visible = bShow
        tdbcEndAccountCode.Visible = bShow
        tdbcStartCostCentre.Visible = bShow
        tdbcEndCostCentre.Visible = bShow

        Me.txtStartAccountCode.Visible = Not bShow
        Me.txtEndAccountCode.Visible = Not bShow
        Me.txtStartCostCentre.Visible = Not bShow
        Me.txtEndCostCentre.Visible = Not bShow

    End Sub

    ''' <summary>
    ''' Fills the Type list, binds the range combos when ShowDropDowns is set and, in analyser mode,
    ''' fills the three field and condition combos.
    ''' </summary>
    Private Sub LoadRangeDropDowns()

        Dim pColumn As New C1.Win.C1List.C1DataColumn()

        Try


            If _dropDownsLoaded Then
                'do nothing 
                Return


            End If
            _dropDownsLoaded = True


            ' Procedure: LoadRangeDropDowns()
            ' Purpose:   Load in the options of which Dropdown in For Range. 
            ' Inputs:    None
            ' Outputs:   None

            Dim lCount As Integer

            With Me.TDBLType

                'clear the list Of columns
                If .Columns.Count = 0 Then

                    For lCount = 0 To .Columns.Count - 1
                        .Columns.RemoveAt(0)
                    Next
                    .DataMode = DataModeEnum.AddItem

                    pColumn = New C1.Win.C1List.C1DataColumn()

                    pColumn.Caption = "Type"

                    .Columns.Add(pColumn)

                    ' The order matters: index 0 All, 1 Balance Sheet and 2 P+L map to
                    ' PostingCodeType in CmdOk_Click.
                    .AddItem("All")
                    .AddItem("Balance Sheet")
                    .AddItem("P+L")

                    'Handle caption and column data
                    .ColumnHeaders = True
                    .Text = "Type"
                    .Refresh()
                End If
            End With

            If Me.ShowDropDowns Then

                SetShowDropdowns(True)

                RaiseEvent LoadDropdowns()

                SetupCodesDropdown(PostingCodeList, TDBCStartPostingCode)
                ' The end combo is bound to a separate list object holding the same DTOs, so the
                ' start and end combos never share one list instance.
                SetupCodesDropdown(New List(Of PostingCodeDownloadDTO)(PostingCodeList), TDBCEndPostingCode)

                ' Account code combos are bound only when cost centres are used; otherwise they
                ' are made visible but get no data source here.
                If UsingCostCentres Then

                    SetupCodesDropdown(CostCentreCodeList, tdbcStartCostCentre)
                    SetupCodesDropdown(New List(Of CostCentreDownloadDTO)(CostCentreCodeList), tdbcEndCostCentre)
                    SetupCodesDropdown(AccountCodeList, tdbcStartAccountCode)

                    With tdbcStartAccountCode
                        .AutoCompletion = True
                        .AutoDropDown = True
                    End With


                    SetupCodesDropdown(New List(Of AccountCodeDownloadDTO)(AccountCodeList), tdbcEndAccountCode)

                    With tdbcEndAccountCode
                        .AutoCompletion = True
                        .AutoDropDown = True
                    End With

                End If
            End If

            If Me.IsAnalyser Then

                Dim lRUN As Integer = 0

                Do
                    ' Controls.Find searches nested containers; indexing (0) throws if no control
                    ' has that name.
                    Dim pField As C1Combo = DirectCast(fraConditions.Controls.Find("TDBCField" + lRUN.ToString(), True)(0), C1Combo)

                    pField.ClearItems()

                    pField.DataMode = DataModeEnum.AddItem
                    pField.ColumnHeaders = False
                    pField.ItemHeight = 20


                    Dim sDescription As String

                    ' Keeps only simple-typed fields from the CurrentYearActuals and
                    ' PreviousYearActuals display groups, and drops any whose previous version
                    ' range name is closing_balance.
                    For Each metaDataField In Me.ExcelMetaData

                        If Not {PropertyType.Complex, PropertyType.Array, PropertyType.ChildList}.Contains(metaDataField.PropertyType) AndAlso
                          metaDataField.ExcelData.DisplayGroup <> "budget_up" AndAlso
                          (metaDataField.ExcelData.DisplayGroup = "CurrentYearActuals" Or
                           metaDataField.ExcelData.DisplayGroup = "PreviousYearActuals") AndAlso
                          metaDataField.ExcelData.PreviousVersionRangeName <> "closing_balance" Then

                            If Not String.IsNullOrEmpty(metaDataField.ExcelData.DisplayGroup) Then
                                sDescription = Me.ExcelMetaData.ExcelGroupHeadingsList(metaDataField.ExcelData.DisplayGroup).Description & ":" & metaDataField.Description
                            Else
                                sDescription = metaDataField.Description
                            End If

                            ' Removes the phrase in any letter case, so a heading "Current Year"
                            ' and description "Balance download from Sage" become "Current
                            ' Year:Balance ".
                            sDescription = Regex.Replace(sDescription, "download from Sage", String.Empty, RegexOptions.IgnoreCase)
                            ' The semicolons split the item into three columns: display text,
                            ' RangeName and Description. CmdOk_Click takes column 1 as the
                            ' condition field, so a semicolon inside a description would shift the
                            ' columns.
                            pField.AddItem(String.Format("{0};{1};{2}", sDescription, metaDataField.RangeName, metaDataField.Description))

                        End If
                    Next
                    Dim pCondition As C1Combo = DirectCast(fraConditions.Controls.Find("TDBCCondition" + lRUN.ToString(), True)(0), C1Combo)
                    pCondition.ClearItems()
                    pCondition.ColumnHeaders = False
                    pCondition.ItemHeight = 20
                    pCondition.DataMode = DataModeEnum.AddItem
                    ' The chosen text itself is passed into Condition by CmdOk_Click, so these
                    ' exact phrases are what the condition carries.
                    pCondition.AddItem("equals")
                    pCondition.AddItem("does not equal")
                    pCondition.AddItem("is greater than")
                    pCondition.AddItem("is less than")

                    lRUN += 1

                Loop While lRUN <= NUMBER_CONDITIONS - 1

            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

  ''' <summary>
  ''' Every item in source must expose a Code property, because DisplayMember is "Code".
  ''' </summary>
  Private Sub SetupCodesDropdown(source As Object,tdbdropdown As C1.Win.C1List.C1Combo)

   
    tdbdropdown.DataSource = source
    tdbdropdown.DisplayMember = "Code"
    tdbdropdown.DropDownWidth = 400
    tdbdropdown.ItemHeight = 20
    tdbdropdown.ColumnHeaders = False
    tdbdropdown.ColumnWidth = 100

  

  End Sub
    ''' <summary>
    ''' Visits only the descendants of ctl, never ctl itself. C1Combo and C1List are treated as
    ''' leaves even though they have child controls, and the traversal matches SaveValues so saved
    ''' names line up with restored ones.
    ''' </summary>
    Private Sub SetValues(ByRef ctl As Control, items As List(Of SettingDto))

        For Each item As Control In ctl.Controls

            If item.Controls.Count > 0 AndAlso item.GetType.FullName <> "C1.Win.C1List.C1Combo" AndAlso item.GetType.FullName <> "C1.Win.C1List.C1List" Then
                SetValues(item, items)

            Else
                SetControlValues(item, items)

            End If

        Next
    End Sub

    ''' <summary>
    ''' Matches the first saved entry with this control's name; a missing or blank value leaves the
    ''' control untouched. Any failure, such as CDbl on non-numeric text, is silently ignored.
    ''' </summary>
    Private Sub SetControlValues(ByRef ctl As Control, items As List(Of SettingDto))

        Try
            Dim ctlName As String = ctl.Name
            Dim setting As SettingDto = items.FirstOrDefault(Function(x) x.Name = ctlName)

            If setting Is Nothing OrElse String.IsNullOrWhiteSpace(setting.Value) Then
                Return
            End If


            If TypeOf ctl Is C1NumericEdit Then
                ' The saved text is read back as a Double, so a saved "12.5" restores as 12.5.
                DirectCast(ctl, C1NumericEdit).Value = CDbl(setting.Value)
            ElseIf TypeOf ctl Is CheckBox OrElse TypeOf ctl Is TextBox OrElse TypeOf ctl Is C1Combo OrElse TypeOf ctl Is C1List Then
                ' Values saved for controls inside the range frames are never restored, so range
                ' fields start from what load and binding set.
                If ctl.Parent.Name <> "fraRanges" And ctl.Parent.Name <> "fraCostCentreRanges" Then

                    If TypeOf ctl Is C1List Then
                        ' FindStringExact returns -1 when the saved text is no longer in the list,
                        ' which leaves nothing selected.
                        DirectCast(ctl, C1List).SelectedIndex = DirectCast(ctl, C1List).FindStringExact(setting.Value)
                    ElseIf TypeOf ctl Is TextBox OrElse TypeOf ctl Is C1Combo Then

                        ' A type derived from TextBox or C1Combo passes the TypeOf test but is
                        ' skipped here, because its full type name differs.
                        Select Case ctl.GetType.FullName

                            Case "C1.Win.C1List.C1Combo", "System.Windows.Forms.TextBox", "System.Windows.Forms.ComboBox"
                                ctl.Text = setting.Value
                        End Select


                    ElseIf TypeOf ctl Is CheckBox Then
                        ' Reads the "True"/"False" text written by SaveControlValues.
                        DirectCast(ctl, CheckBox).Checked = CBool(setting.Value)
                    End If
                End If
            End If


        Catch ex As Exception
            'swallow
        End Try

    End Sub
    ''' <summary>
    ''' Sets both the start and end cost centre, choosing combos or text boxes by ShowDropDowns
    ''' rather than by visibility.
    ''' </summary>
    Private Sub SetStartCC()
        Try

            If ShowDropDowns Then
                tdbcStartCostCentre.Text = BudgetDownloadView.StartCostCentre
                tdbcEndCostCentre.Text = BudgetDownloadView.EndCostCentre
            Else
                txtStartCostCentre.Text = BudgetDownloadView.StartCostCentre
                txtEndCostCentre.Text = BudgetDownloadView.EndCostCentre

            End If
        Catch ex As Exception
            Throw ex

        End Try
    End Sub

    Private Sub SetEndCC()

        If ShowDropDowns Then
            tdbcEndCostCentre.Text = BudgetDownloadView.EndCostCentre
            tdbcEndCostCentre.Text = BudgetDownloadView.EndCostCentre
        Else
            txtEndCostCentre.Text = BudgetDownloadView.EndCostCentre
            txtEndCostCentre.Text = BudgetDownloadView.EndCostCentre

        End If

    End Sub


    Private Sub SetEndAC()

        If ShowDropDowns Then
            tdbcEndAccountCode.Text = BudgetDownloadView.EndAccountCode
            tdbcEndAccountCode.Text = BudgetDownloadView.EndAccountCode
        Else
            txtEndAccountCode.Text = BudgetDownloadView.EndAccountCode
            txtEndAccountCode.Text = BudgetDownloadView.EndAccountCode

        End If

    End Sub


    ''' <summary>
    ''' Also sets the end account code alongside the start.
    ''' </summary>
    Private Sub SetStartAC()

        If ShowDropDowns Then
            tdbcStartAccountCode.Text = BudgetDownloadView.StartAccountCode
            tdbcEndAccountCode.Text = BudgetDownloadView.EndAccountCode
        Else
            txtStartAccountCode.Text = BudgetDownloadView.StartAccountCode
            txtEndAccountCode.Text = BudgetDownloadView.EndAccountCode

        End If
    End Sub
    ''' <summary>
    ''' Chooses the target by which control is currently visible, unlike the cost centre and account
    ''' helpers, which use ShowDropDowns.
    ''' </summary>
    Private Sub SetStartPC(ByRef sVal As String)

        If txtStartPostingCode.Visible Then
            txtStartPostingCode.Text = sVal
        Else
            TDBCStartPostingCode.Text = sVal
        End If
    End Sub

    Private Sub SetEndPC(ByRef sVal As String)
        If txtEndPostingCode.Visible Then
            txtEndPostingCode.Text = sVal
        Else
            TDBCEndPostingCode.Text = sVal
        End If
    End Sub

    ''' <summary>
    ''' Shows the form modally and returns only after it closes.
    ''' </summary>
    Friend Function InternalShowMe() As Boolean
        Me.Text = lblTitle.Text
        Me.ShowDialog()
        Return result
    End Function

    Private isDone As Boolean = False

    Private Sub frmWebserviceSettings_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint

        If Not isDone Then

            isDone = True

        End If

    End Sub

    ''' <summary>
    ''' Re-applies visibility on each toggle; the dropdowns still load at most once because of the
    ''' guard.
    ''' </summary>
    Private Sub chkUsePCsOnSpreadsheet_Click(sender As System.Object, e As System.EventArgs) Handles chkUsePCsOnSpreadsheet.Click

        Try
            EnabledRangeInput()
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Leaves the rest of BudgetDownloadView and the saved settings untouched.
    ''' </summary>
    Private Sub CmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles CmdCancel.Click

        Me.BudgetDownloadView.OKSelected = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Clears the three condition rows (values set to "0"), the twelve budget combos, the period,
    ''' both the combo and text forms of every range, and three checkboxes. TDBLType is left as it
    ''' is, and nothing is persisted until OK.
    ''' </summary>
    Private Sub cmdClearAllConditions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClearAllConditions.Click
        Dim lRUN As Short

        lRUN = 0

        Do While lRUN <= NUMBER_CONDITIONS - 1

            DirectCast(Me.Controls.Find("TDBCCondition" & lRUN.ToString(), True)(0), C1Combo).Text = Nothing
            DirectCast(Me.Controls.Find("TDBCField" & lRUN.ToString(), True)(0), C1Combo).Text = Nothing
            DirectCast(Me.Controls.Find("TDBNCondValue" & lRUN.ToString(), True)(0), TextBox).Text = "0"



            lRUN = lRUN + 1
        Loop

        lRUN = 1
        Do While lRUN <= 12

            ' Budget combos are numbered 1 to 12, while condition rows are numbered 0 to 2.
            Me.Controls.Find(String.Format("TDBCBudgetCode_{0}", lRUN), True)(0).Text = Nothing
            lRUN = lRUN + 1
        Loop
        TDBCPeriodNumber.Text = Nothing
        tdbcStartAccountCode.Text = Nothing
        tdbcEndAccountCode.Text = Nothing
        tdbcStartCostCentre.Text = Nothing
        tdbcEndCostCentre.Text = Nothing
        TDBCStartPostingCode.Text = Nothing
        TDBCEndPostingCode.Text = Nothing
        txtStartPostingCode.Text = Nothing
        txtEndPostingCode.Text = Nothing
        txtStartAccountCode.Text = Nothing
        txtEndAccountCode.Text = Nothing
        txtStartCostCentre.Text = Nothing
        txtEndCostCentre.Text = Nothing


        Me.chkTurnCalcOff.Checked = False
        Me.chkUsePCsOnSpreadsheet.Checked = False
        Me.chkPCSWithNoBudgets.Checked = False
    End Sub


    ''' <summary>
    ''' Copies every input into BudgetDownloadView, rebuilds ConditionsList, saves the settings,
    ''' closes the form and then sets OKSelected. An exception is shown in a message and the
    ''' remaining steps are skipped.
    ''' </summary>
    Private Sub CmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOk.Click
        Dim lRUN As Integer
        Dim sField As String
        Dim dValue As Double
        Try
            lRUN = 1

            Do
                ' Shifts the number by one: TDBCBudgetCode_1 goes to BudgetCode(0) and
                ' TDBCBudgetCode_12 to BudgetCode(11).
                Me.BudgetDownloadView.BudgetCode(lRUN - 1) = Me.Controls.Find(String.Format("TDBCBudgetCode_{0}", lRUN), True)(0).Text
                lRUN = lRUN + 1
            Loop While lRUN <= 12


            If TDBCStartPostingCode.Visible Then

                BudgetDownloadView.StartPostCode = Trim(TDBCStartPostingCode.Text)
                BudgetDownloadView.EndPostCode = Trim(TDBCEndPostingCode.Text)
            Else
                BudgetDownloadView.StartPostCode = Trim(txtStartPostingCode.Text)
                BudgetDownloadView.EndPostCode = Trim(txtEndPostingCode.Text)
            End If


            ' Without cost centres, the view keeps whatever cost centre values it already had.
            If UsingCostCentres = True Then
                If tdbcStartCostCentre.Visible = True Then
                    BudgetDownloadView.StartCostCentre = Trim(tdbcStartCostCentre.Text)
                    BudgetDownloadView.EndCostCentre = Trim(tdbcEndCostCentre.Text)
                Else
                    BudgetDownloadView.StartCostCentre = Trim(txtStartCostCentre.Text)
                    BudgetDownloadView.EndCostCentre = Trim(txtEndCostCentre.Text)
                End If
            End If

            'Get account code ranges
            'Check if the combos are visible or the text boxes are visible


            If tdbcStartAccountCode.Visible = True Then
                BudgetDownloadView.StartAccountCode = Trim(tdbcStartAccountCode.Text)
                BudgetDownloadView.EndAccountCode = Trim(tdbcEndAccountCode.Text)
            Else
                BudgetDownloadView.StartAccountCode = Trim(txtStartAccountCode.Text)
                BudgetDownloadView.EndAccountCode = Trim(txtEndAccountCode.Text)
            End If

            BudgetDownloadView.PostsWithoutBudgets = chkPCSWithNoBudgets.Checked
            BudgetDownloadView.TurnOffCalc = chkTurnCalcOff.Checked
            ' This is the only place the backing field is set.
            m_UseSpreadsheetPostingCodes = chkUsePCsOnSpreadsheet.Checked

            BudgetDownloadView.YTDPeriod = Me.TDBCPeriodNumber.Text


            If Me.ConditionsList Is Nothing Then
                Me.ConditionsList = New List(Of Condition)
            End If

            ' Cleared on every OK so that pressing OK again does not duplicate conditions.
            Me.ConditionsList.Clear()

            ' Uses the value just stored from the checkbox, so conditions are collected only in
            ' analyser mode when spreadsheet posting codes are off.
            If Me.IsAnalyser And Not Me.UseSpreadsheetPostingCodes Then
                'Post Code Conditions
                lRUN = 0

                Do
                    sField = DirectCast(Me.Controls.Find("TDBCField" & lRUN.ToString(), True)(0), C1Combo).Columns(1).Value.ToString()
                    Dim sCondition As String = DirectCast(Me.Controls.Find("TDBCCondition" & lRUN.ToString(), True)(0), C1Combo).Text

                    ' IsNumeric guards the CDbl conversion of the entered value.
                    If IsNumeric(DirectCast(Me.Controls.Find("TDBNCondValue" & lRUN.ToString(), True)(0), C1NumericEdit).Text) Then
                        dValue = CDbl(DirectCast(Me.Controls.Find("TDBNCondValue" & lRUN.ToString(), True)(0), C1NumericEdit).Text)

                    End If


                    ' Rows with an empty field or condition are skipped; for example, field "x",
                    ' "is greater than" and 100 produce Condition("x", 100, "is greater than").
                    If Not String.IsNullOrEmpty(sField) AndAlso Not String.IsNullOrEmpty(sCondition) AndAlso Not IsDBNull(dValue) Then
                        Me.ConditionsList.Add(New Condition(sField, dValue, sCondition))
                    End If

                    lRUN += 1
                Loop While lRUN <= NUMBER_CONDITIONS - 1
            End If


            ' A SelectedIndex of -1 (nothing chosen) matches no case and leaves PostingCodeType as
            ' it was.
            Select Case TDBLType.SelectedIndex

                Case 0
                    BudgetDownloadView.PostingCodeType = PostingCodeType.All
                Case 1
                    BudgetDownloadView.PostingCodeType = PostingCodeType.BalanceSheet
                Case 2
                    BudgetDownloadView.PostingCodeType = PostingCodeType.PNL
            End Select

            ' Multi-sheet mode always forces All, whatever the list shows.
            If Me.MultiSheetMode Then
                BudgetDownloadView.PostingCodeType = PostingCodeType.All
            End If


        
            ' Runs before Close so the values are stored for the next load.
            SaveSettings()

            
            Me.Close()

            Me.BudgetDownloadView.OKSelected = True
        Catch ex As Exception
            Dim x As New ErrorMessageDisplay
            x.Display(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Collects values from every descendant of each top-level control, serializes the list to XML
    ''' in DownloadFormSettings and persists the user settings. Range controls are saved too,
    ''' although SetControlValues skips restoring them.
    ''' </summary>
    Private Sub SaveSettings()

        Dim items As New List(Of SettingDto)
        For si As Integer = 0 To Controls.Count - 1

            Dim ctl As Control = Controls(si)
            SaveValues(ctl, items)

        Next
        My.Settings.DownloadFormSettings = ObjectXMLSerializer(Of List(Of SettingDto)).SaveToString(items)
        My.Settings.Save()


    End Sub

    Private Sub SaveValues(ByRef ctl As Control, items As List(Of SettingDto))

        For Each item As Control In ctl.Controls

            If item.Controls.Count > 0 AndAlso item.GetType.FullName <> "C1.Win.C1List.C1Combo" AndAlso item.GetType.FullName <> "C1.Win.C1List.C1List" Then
                SaveValues(item, items)

            Else
                SaveControlValues(item, items)

            End If

        Next
    End Sub


    ''' <summary>
    ''' When nothing has been saved yet, the controls keep their designer and load-time values.
    ''' </summary>
    Private Sub SetDefaults()
        If Not String.IsNullOrWhiteSpace(My.Settings.DownloadFormSettings) Then
            Dim settings As List(Of SettingDto) = ObjectXMLSerializer(Of List(Of SettingDto)).FromString(My.Settings.DownloadFormSettings)

            For si As Integer = 0 To Controls.Count - 1

                Dim ctl As Control = Controls(si)
                SetValues(ctl, settings)

            Next

        End If


    End Sub

    ''' <summary>
    ''' Matches the exact type name, so labels, buttons and frames add no entry. The format for each
    ''' type is the one its restore expects: C1List text via FindStringExact, numeric Value via CDbl
    ''' and checkbox Boolean text via CBool. Each control has its own try, so one failure does not
    ''' stop the rest from saving.
    ''' </summary>
    Private Sub SaveControlValues(ByRef ctl As Control, items As List(Of SettingDto))
        Try
            Select Case ctl.GetType.FullName

                Case "C1.Win.C1List.C1List"
                    items.Add(New SettingDto() With {.Name = ctl.Name, .Value = DirectCast(ctl, C1List).SelectedText})

                Case "C1.Win.C1List.C1Combo", "System.Windows.Forms.TextBox", "System.Windows.Forms.ComboBox"

                    items.Add(New SettingDto() With {.Name = ctl.Name, .Value = ctl.Text})

                Case "C1.Win.C1Input.C1NumericEdit"
                    items.Add(New SettingDto() With {.Name = ctl.Name, .Value = DirectCast(ctl, C1NumericEdit).Value.ToString()})

                Case "System.Windows.Forms.CheckBox"

                    items.Add(New SettingDto() With {.Name = ctl.Name, .Value = DirectCast(ctl, CheckBox).Checked.ToString()})

            End Select

        Catch ex As Exception
            'swallow
        End Try

    End Sub

End Class
