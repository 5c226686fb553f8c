Imports System.ComponentModel
Imports System.Linq.Expressions
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Prilelia.API.Types
Imports Prilelia.API.Types.MetaData
Imports Prilelia.API.Types.Progress
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.Excelerator
Imports Prilelia.Excelerator.Browses
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Designer
Imports Prilelia.Excelerator.ExcelInterface
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.SpreadsheetInterface
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals
Imports Prilelia.IxleVo.Finance.Types.Data.GL
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.Wpf

Partial Public Class Excelerator
    Inherits IxleVo.ExceleratorBase

    ''' <summary>
    ''' Used in two places: it sizes the budget list that GetOpeningBalance sends with its download,
    ''' and it is the position OnCreateArrayRange checks for a "1" straight after the 18-character
    ''' prefix "down_budget_period".
    ''' </summary>
    Private Const NUM_BUDGETS As Integer = 18

    ''' <summary>
    ''' Picks which year's actuals GetOpeningBalance downloads; TransactionDrillDown sets it from
    ''' the clicked column, and NoBalance means no opening balance is fetched.
    ''' </summary>
    Public Enum OpeningBalanceType
        PreviousYear
        CurrentYear
        FutureYear
        NoBalance
    End Enum

    Public Property [FinanceBrowseAPI] As IBudgetActualsBrowseAPI
    Public Property ExConfiguration As IExConfiguration
    Public Property PostingExcelMetaDataSource As IExcelMetaDataSource

    Private _customSpreadSheetObjProvider As CustomSpreadSheetObjProvider

    ''' <summary>
    ''' Each read copies CurrentApplication onto the provider before returning it, so callers always
    ''' get a provider bound to the Excel instance this class is using.
    ''' </summary>
    Public Property [CustomSpreadSheetObjProvider] As CustomSpreadSheetObjProvider
        Get
            _customSpreadSheetObjProvider.CurrentApplication = Me.CurrentApplication
            Return _customSpreadSheetObjProvider
        End Get
        Set
            _customSpreadSheetObjProvider = Value
        End Set
    End Property

    Protected WithEvents _budgetActualsAPI As IBudgetActualsAPI
    ''' <summary>
    ''' Setting the API also marks it as an Excelerator client when it supports the licencing
    ''' interface; an API without that interface is stored unchanged.
    ''' </summary>
    Public Property [BudgetActualsAPI] As IBudgetActualsAPI
        Get
            Return _budgetActualsAPI
        End Get
        Set(value As IBudgetActualsAPI)
            _budgetActualsAPI = value

            Dim licencingApi As API.Types.Interfaces.ILicencingAPI
            licencingApi = TryCast(_budgetActualsAPI, API.Types.Interfaces.ILicencingAPI)
            If Not licencingApi Is Nothing Then
                licencingApi.IsExcelerator = True
            End If
        End Set
    End Property

    Private _keyRangeName As String
    ''' <summary>
    ''' Computed once, on first read, as the full property path of BudgetActualsDTO.Code, and cached
    ''' after that.
    ''' </summary>
    Public Overrides ReadOnly Property [KeyRangeName] As String
        Get
            If _keyRangeName Is Nothing Then
                _keyRangeName = MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.Code)
            End If
            Return _keyRangeName
        End Get
    End Property

    Protected Overrides ReadOnly Property ProgramName As String
        Get
            Return "Analyser"
        End Get
    End Property

    Private _BusinessDTO As IMainBusinessObject
    Protected Overrides Property BusinessDTO As IMainBusinessObject
        Get
            Return _BusinessDTO
        End Get
        Set(value As IMainBusinessObject)
            _BusinessDTO = value
        End Set
    End Property

    Private _currentApplication As Excel.Application = Nothing

    ''' <summary>
    ''' Resolved lazily from the Autofac module scope on first use, unless a caller has already
    ''' assigned an application.
    ''' </summary>
    Public Property CurrentApplication As Excel.Application
        Get
            If _currentApplication Is Nothing Then _currentApplication = Autofac.ResolutionExtensions.Resolve(Of Excel.Application)(ModuleScope)
            Return _currentApplication
        End Get
        Set
            _currentApplication = Value
        End Set
    End Property

    ''' <summary>
    ''' Only NL journals get a message, built from the item number of the first journal in the list;
    ''' any other business object gives an empty string.
    ''' </summary>
    Protected Overrides Function SavedMessage(result As IMainBusinessObject) As String
            Return If(TypeOf BusinessDTO Is NLJournalBaseDTO, $"{CType(BusinessDTO, NLJournalBaseDTO).NLJournalsList.First.ItemNo} is saved", String.Empty)
    End Function

    Public ReadOnly Property ActiveSheet As Excel.Worksheet
        Get
            Return CType(CurrentApplication.ActiveSheet, Excel.Worksheet)
        End Get
    End Property

    ''' <summary>
    ''' Flow: check the ranges, fill the dialog's defaults from the sheet, show the dialog, then
    ''' import only when the user confirms.
    ''' </summary>
    Public Sub Download()
        ValidateRanges()

        Dim downloadForm As New frmDownload
        Dim bcvm As New BudgetDownloadView

        With downloadForm
            .ShowDropDowns = True
            .UsingCostCentres = True
            .IsAnalyser = True
            .ExcelMetaData = ExcelMetaData
            ' SetDefaultsFromSheet returns True when the sheet already holds a start posting code,
            ' cost centre or account code. In that case the option to use the sheet's own
            ' posting-code column is switched off.
            .AllowUseSpreadsheetPostingCodes = Not SetDefaultsFromSheet(bcvm)
            If .ShowDropDowns Then

                .BudgetDownloadView = bcvm
                .PostingCodeList = FinanceBrowseAPI.GetNominalCodes
                .AccountCodeList = FinanceBrowseAPI.GetAccountCodes
                .CostCentreCodeList = FinanceBrowseAPI.GetCostCentres
                .BudgetCodeList = FinanceBrowseAPI.GetBudgets
                .PeriodList = FinanceBrowseAPI.PeriodList
                .IsAnalyser = True
                .ShowDialog()

            End If

        End With

        If bcvm.OKSelected Then

            Dim beCalc As Excel.XlCalculation

            ' The calculation mode is saved before Excel is switched to manual, and the Finally
            ' block puts it back even if the import throws. beCalc is only read when TurnOffCalc
            ' is set.
            If bcvm.TurnOffCalc Then
                beCalc = CurrentApplication.Calculation
                CurrentApplication.Calculation = Excel.XlCalculation.xlCalculationManual
            End If

            Try
                Call ImportIntoSheet(bcvm, downloadForm.UseSpreadsheetPostingCodes, downloadForm.ConditionsList)
            Finally
                If bcvm.TurnOffCalc Then CurrentApplication.Calculation = beCalc
            End Try

        End If

    End Sub


    ''' <summary>
    ''' Builds the download parameters from the dialog and the sheet, fetches rows either for the
    ''' codes listed on the sheet or for the dialog's code ranges, then rewrites the sheet. Returns
    ''' the number of rows written, or 0 when none come back.
    ''' </summary>
    Private Function ImportIntoSheet(ByVal context As BudgetDownloadView, ByVal useSpreadsheetPostingCodes As Boolean, ByVal conditionsList As List(Of Condition)) As Integer

        Dim ObjParams As New BudgetActualsDownloadParams
        Dim colBudgetActuals As List(Of BudgetActualsDTO)

        ' A blank period is filled from the NLPERIOD system key for the SQL filter below; only a
        ' period typed in the dialog sets CurrentPeriodNumber.
        If String.IsNullOrWhiteSpace(context.YTDPeriod) Then
            context.YTDPeriod = GetYTDPeriod()
        Else
            ObjParams.CurrentPeriodNumber = Convert.ToInt16(context.YTDPeriod)
        End If

        With ObjParams
            .PostingCodeType = PostingCodeType.PostingCodeDTO
            .Budgets = CType(context.BudgetCode, List(Of String))

            .GetCodesWithoutBudgets = context.PostsWithoutBudgets

            .DoCostCentres = DoCostCentre()
            ' Each year's actuals are requested only when the sheet has a named range for that
            ' column, so years the sheet does not show are not fetched.
            .LastYearsActualsRequired = ActualsRequired(MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.PreviousYearActuals))
            .ThisYearsActualsRequired = ActualsRequired(MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.CurrentYearActuals))
            .NextYearsActualsRequired = ActualsRequired(MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.FutureYearActuals))
            ' This assignment overrides the one above. Using the sheet's code list forces codes
            ' without budgets to be included, so every listed code comes back.
            If useSpreadsheetPostingCodes Then
                .GetCodesWithoutBudgets = True
            Else
                .GetCodesWithoutBudgets = context.PostsWithoutBudgets
            End If

            .DetailOnly = True
            .AdditionalSQLCondition = AddAdditionSelectionSQL(context.YTDPeriod, conditionsList)
        End With

        ' Each non-blank cell of the Code column becomes a CodeListItem that keeps its sheet row
        ' as Position. For example, codes in rows 1 and 3 with row 2 blank give two items with
        ' positions 1 and 3.
        If useSpreadsheetPostingCodes Then
            Dim PostingCodes As String = RangeNames.FullRangeName(ExcelMetaData(MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(d) d.Code)).RangeName)
            Dim sCode As String
            Dim CodeArray As List(Of CodeListItem) = New List(Of CodeListItem)
            For i As Integer = 1 To SpreadsheetIO.GetRowCount(PostingCodes)
                sCode = SpreadsheetIO.GetValue(i, PostingCodes)
                If Not String.IsNullOrWhiteSpace(sCode) Then CodeArray.Add(New CodeListItem() With {.Code = sCode, .Position = i})
            Next
            colBudgetActuals = BudgetActualsAPI.DownloadPostingCodesFromList(ObjParams, CodeArray)

        Else
            With ObjParams
                .StartPostCode = context.StartPostCode
                .EndPostCode = context.EndPostCode
                .StartAccountCode = context.StartAccountCode
                .EndAccountCode = context.EndAccountCode
                .StartCostCentre = context.StartCostCentre
                .EndCostCentre = context.EndCostCentre
                .PostingCodeType = context.PostingCodeType
                colBudgetActuals = BudgetActualsAPI.DownloadBudgetActuals(ObjParams)
            End With
        End If

        ' The sheet is cleared and the parameters are written back before the empty check, so even
        ' a download with no results leaves the criteria on the sheet.
        SpreadsheetIOAPI.ClearAllRanges()
        SpreadsheetIOAPI.PutDTOToSheet(ObjParams)
        If colBudgetActuals IsNot Nothing AndAlso colBudgetActuals.Count = 0 Then
            CustomMessage.ShowInformation("No data found")
            Return 0
        End If
        ' Rows are written starting at index 1 of the list ranges.
        SpreadsheetIOAPI.PutDTOListToSheet(colBudgetActuals, 1)

        Return colBudgetActuals.Count
    End Function


    Public Sub ClearAllRanges()

        If CustomMessage.ShowMessage("Please confirm that you want to clear the sheet?", "Confirm...",
                MessageBoxIcon.Question, MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button1) = DialogResult.OK Then
            ClearAllRangesNoConfirmation()
        End If

    End Sub

    Protected Sub ClearAllRangesNoConfirmation()

        DefineRanges()
        SpreadsheetIOAPI.ClearAllRanges()

    End Sub

    ''' <summary>
    ''' Collects a code for every selected cell, sums the numeric values of those cells, and works
    ''' out a nominal year and period range from the column the cells are in. It then opens the
    ''' transactions form for those codes; if the column matches no known year or period, nothing is
    ''' shown.
    ''' </summary>
    Public Sub TransactionDrillDown(ByVal currentValue As Object)
        Dim sPostCode As String = String.Empty
        Dim sValues As Object

        Try
            ValidateRanges()

            Dim iRow As Integer
            Dim CodeList As New List(Of CodeListItem)
            Dim TransactionRange As New TransactionRange
            Dim AccountCodeSheet As Boolean

            sValues = SpreadsheetIO.GetActiveRangeValue
            ' A sheet with no Code range is treated as an account-code sheet. There each cell's
            ' cost centre is drilled into instead of its nominal code.
            AccountCodeSheet = Not RangeGroupStatus.PropertyExists(Of BudgetActualsDTO)(Function(x) x.Code)
            TransactionRange.CodeListType = If(AccountCodeSheet, CodeListType.CostCentre, CodeListType.Nominal)

            Dim CurrentSheet As String = Nothing
            Dim CurrentRange As String = Nothing
            Dim CheckRanges As Boolean = True
            Dim iBudget As Double = 0.0
            Dim ExcelMeta As Types.MetaData.ExcelMetaDataField

            ' Every cell in the selection must lie on one sheet and in one range. The first pass
            ' has no previous sheet or range to compare against, so those checks only begin with
            ' the second cell.
            For Each r As Excel.Range In CType(ActiveSheet.Application.Selection, Excel.Range)

                If ActiveSheet.Name <> CurrentSheet And CurrentSheet <> Nothing Then
                    Throw New Exception("Different ranges selected")
                End If
                CurrentSheet = ActiveSheet.Name

                ' The cell is activated so that InAnyRange can report which range and row it falls
                ' in; a negative row means the cell is outside every range.
                r.Activate()
                ExcelMeta = SpreadsheetIOAPI.InAnyRange(iRow)

                If iRow < 0 Then Throw New Exception("Not in a valid excel cell for transaction drilldown")

                If CurrentRange <> ExcelMeta.RangeName And Not String.IsNullOrEmpty(CurrentRange) Then
                    Throw New Exception("Different ranges selected")
                End If

                CurrentRange = ExcelMeta.PropertyName.FullName

                If AccountCodeSheet Then
                    sPostCode = Convert.ToString(SpreadsheetIOAPI.GetValue(Of BudgetActualsDTO)(iRow, Function(x) x.CostCentre))
                Else
                    sPostCode = Convert.ToString(SpreadsheetIOAPI.GetValue(Of BudgetActualsDTO)(iRow, Function(x) x.Code))
                End If

                If String.IsNullOrWhiteSpace(sPostCode) Then Throw New Exception("Nominal Code or Cost Centre missing for a selected cell")

                ' Position -1 marks these codes as not tied to a sheet row, unlike the codes built
                ' during download.
                CodeList.Add(New CodeListItem() With {.Code = sPostCode, .Position = -1})

                ' Cells in the Code and CostCentre columns add nothing to the total; any other
                ' column adds its cell value when it is numeric.
                Select Case ExcelMeta.RangeName
                    Case MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.Code)
                    Case MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.CostCentre)
                    Case Else
                        If r.Value IsNot Nothing AndAlso IsNumeric(r.Value) Then
                            iBudget += CDbl(IIf(r.Value Is Nothing, 0.0, r.Value))
                        End If
                End Select
            Next

            Dim BudgetActuals As New frmTransactions
            BudgetActuals.CustomSpreadSheetObjProvider = Me.CustomSpreadSheetObjProvider
            BudgetActuals.ShowOpeningBalance = False
            BudgetActuals.ShowTotalBalance = True
            BudgetActuals.TransactionRange = TransactionRange
            BudgetActuals.WorkBook = CType(ActiveSheet.Parent, Excel.Workbook)
            BudgetActuals.CodeList = CodeList
            BudgetActuals.BudgetActualsAPI = BudgetActualsAPI
            BudgetActuals.ExConfiguration = ExConfiguration
            BudgetActuals.ExcelMetaData = ExcelMetaData
            BudgetActuals.SpreadsheetAPI = SpreadsheetAPI
            BudgetActuals.SpreadsheetIOAPI = SpreadsheetIOAPI
            Dim BalType As OpeningBalanceType = OpeningBalanceType.NoBalance

            ' The column's property path decides the year and period bounds. For example,
            ' CurrentYearActuals.YearToDateBalance gives the NLYEAR year, periods 01 to NLPERIOD,
            ' and a current-year opening balance.
            Select Case CurrentRange
                Case MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.Code)
                    BudgetActuals.ShowTotalBalance = False
                Case MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.CostCentre)
                    BudgetActuals.ShowTotalBalance = False
                Case MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.CurrentBalance)
                    If Not AccountCodeSheet Then
                        ' Only NLYEAR is taken here; the nominal-code lookup result is not used
                        ' afterwards.
                        Dim Temp = FinanceBrowseAPI.GetNominalCodes.Where(Function(n) n.Code = sPostCode).FirstOrDefault
                        TransactionRange.NLYear = GetSystemKeyValue("NLYEAR")
                    End If
                Case MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.CurrentYearActuals.YearTotal)
                    ' Only the last two characters of NLYEAR are kept for the year-total column.
                    ' The other current-year cases pass the key value unchanged.
                    TransactionRange.NLYear = Right(GetSystemKeyValue("NLYEAR"), 2)
                Case MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.PreviousYearActuals.YearTotal)
                    TransactionRange.NLYear = PreviousYear()
                Case MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.CurrentYearActuals.YearToDateBalance)
                    TransactionRange.NLYear = GetSystemKeyValue("NLYEAR")
                    TransactionRange.StartTransPeriod = "01"
                    TransactionRange.EndTransPeriod = GetSystemKeyValue("NLPERIOD")
                    BudgetActuals.ShowOpeningBalance = True
                    BalType = OpeningBalanceType.CurrentYear
                Case MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.PreviousYearActuals.YearToDateBalance)
                    TransactionRange.NLYear = PreviousYear()
                    TransactionRange.StartTransPeriod = "01"
                    TransactionRange.EndTransPeriod = GetSystemKeyValue("NLPERIOD")
                    BudgetActuals.ShowOpeningBalance = True
                    BalType = OpeningBalanceType.PreviousYear
                Case MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.CurrentYearActuals.CurrentPeriodBalance)
                    TransactionRange.NLYear = GetSystemKeyValue("NLYEAR")
                    TransactionRange.StartTransPeriod = GetSystemKeyValue("NLPERIOD")
                    TransactionRange.EndTransPeriod = GetSystemKeyValue("NLPERIOD")
                Case MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.PreviousYearActuals.CurrentPeriodBalance)
                    TransactionRange.NLYear = PreviousYear()
                    TransactionRange.StartTransPeriod = GetSystemKeyValue("NLPERIOD")
                    TransactionRange.EndTransPeriod = GetSystemKeyValue("NLPERIOD")
                Case MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.FutureYearActuals.YearTotal)
                    TransactionRange.NLYear = NextYear()
                Case MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.FutureYearActuals.YearToDateBalance)
                    TransactionRange.NLYear = NextYear()
                    TransactionRange.StartTransPeriod = "01"
                    TransactionRange.EndTransPeriod = GetSystemKeyValue("NLPERIOD")
                    BudgetActuals.ShowOpeningBalance = True
                    BalType = OpeningBalanceType.FutureYear
                Case MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.CurrentYearActuals.ClosingYearBalance)
                    TransactionRange.NLYear = GetSystemKeyValue("NLYEAR")
                    BudgetActuals.ShowOpeningBalance = True
                    BalType = OpeningBalanceType.CurrentYear
                Case MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.FutureYearActuals.CurrentPeriodBalance)
                    TransactionRange.NLYear = NextYear()
                    TransactionRange.StartTransPeriod = GetSystemKeyValue("NLPERIOD")
                    TransactionRange.EndTransPeriod = GetSystemKeyValue("NLPERIOD")
                ' Any column not listed falls through to the per-period search below.
                Case Else
                    CheckRanges = False
            End Select

            If Not CheckRanges Then
                'loop through the period columns
                Dim ColLastPeriod As Short

                ColLastPeriod = CType(GetSystemKeyValue("LASTPERIOD"), Short)

                Dim Period As Short
                Dim NLPeriod As String

                ' Looks for a column named after a single period. For example, period 3 is
                ' formatted "03" and matched against "<CurrentYearActuals path>.Period03", which
                ' limits the drilldown to that one period of the current year. Previous-year and
                ' future-year periods are matched the same way.
                For Period = 1 To ColLastPeriod
                    NLPeriod = Period.ToString("D2")
                    If CurrentRange = $"{MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.CurrentYearActuals)}.Period{NLPeriod}" Then
                        TransactionRange.NLYear = GetSystemKeyValue("NLYEAR")
                        TransactionRange.StartTransPeriod = NLPeriod
                        TransactionRange.EndTransPeriod = NLPeriod
                        CheckRanges = True
                        Exit For
                    ElseIf CurrentRange = $"{MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.PreviousYearActuals)}.Period{NLPeriod}" Then
                        TransactionRange.NLYear = PreviousYear()
                        TransactionRange.StartTransPeriod = NLPeriod
                        TransactionRange.EndTransPeriod = NLPeriod
                        CheckRanges = True
                        Exit For
                    ElseIf CurrentRange = $"{MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.FutureYearActuals)}.Period{NLPeriod}" Then
                        TransactionRange.NLYear = NextYear()
                        TransactionRange.StartTransPeriod = NLPeriod
                        TransactionRange.EndTransPeriod = NLPeriod
                        CheckRanges = True
                        Exit For
                    End If
                Next
            End If

            If CheckRanges = True Then
                ' Any failure while fetching the opening balance or setting the total is caught
                ' and ignored, so the transactions form still opens, just without those figures.
                Try
                    If BalType <> OpeningBalanceType.NoBalance Then
                        BudgetActuals.OpeningBalance = GetOpeningBalance(CodeList, BalType)
                    End If

                    ' The total passed on is the sum of the numeric selected cells. The Code and
                    ' CostCentre cases switch it off, because those columns hold codes, not
                    ' amounts.
                    If BudgetActuals.ShowTotalBalance = True Then
                        BudgetActuals.TotalBalance = iBudget
                    End If
                Catch ex As Exception
                End Try

                TransactionRange.CodeList = CodeList
                BudgetActuals.ShowTransactions(Nothing, True)
            End If

            ActiveSheet.Application.DisplayAlerts = True

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Asks for confirmation before deleting every sheet that AnalyseSheet recognises as an
    ''' analysis sheet.
    ''' </summary>
    Public Sub RemoveAdjustmentSheetsWarning()

        ValidateRanges()
        If CustomMessage.ShowMessage("This will remove all adjustment sheets.  Are you sure?", "Confirm delete...",
                        MessageBoxIcon.Question, MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button1) = DialogResult.OK Then
            RemoveAdjustmentSheets()
        End If

    End Sub

    Private Sub RemoveAdjustmentSheets()
        Dim AnalyseSheet As New AnalyseSheet
        Dim firstSheet As Excel.Worksheet

        ' Alerts are suppressed so that Worksheet.Delete does not ask the user to confirm each
        ' sheet; they are switched back on at the end.
        ActiveSheet.Application.DisplayAlerts = False

        ' The first pass finds the first sheet that is not an analysis sheet; the second pass
        ' deletes every analysis sheet.
        For Each ws As Excel.Worksheet In CurrentApplication.Worksheets
            AnalyseSheet.AnalysisSheet = ws
            If Not AnalyseSheet.IsAnalysisSheet Then
                firstSheet = ws
                Exit For
            End If
        Next


        For Each ws As Excel.Worksheet In CurrentApplication.Worksheets
            AnalyseSheet.AnalysisSheet = ws
            If AnalyseSheet.IsAnalysisSheet Then
                If firstSheet.Name = ws.Name Then
                    ws.Activate()
                End If
                ws.Delete()
            End If
        Next

        ActiveSheet.Application.DisplayAlerts = True

    End Sub

    ''' <summary>
    ''' When the base class offers no browse for the cell, this looks the cell up in the posting
    ''' sheet's ranges instead. The range found is stored in _postingExcelMeta for
    ''' CreateBrowseObject.
    ''' </summary>
    Public Overrides Function BrowseAvailableForThisRange() As Boolean
        Dim Result As Boolean

        ' Cleared first so that a range found for an earlier cell cannot leak into
        ' CreateBrowseObject for this one.
        _postingExcelMeta = Nothing
        Result = MyBase.BrowseAvailableForThisRange

        If Not Result Then
            If CurrentExcelMeta IsNot Nothing Then
                ' The CurrentBalance column counts as browsable while _postingExcelMeta stays
                ' Nothing, so CreateBrowseObject hands it to the base implementation.
                If MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.CurrentBalance) = CurrentExcelMeta.PropertyName.FullName Then Return True
            End If

            CustomSpreadSheetObjProvider.DefineRanges()

            _postingExcelMeta = CustomSpreadSheetObjProvider.GetSpreadSheetIOAPI.InAnyRange(OffsetInBrowseRange)

            If _postingExcelMeta Is Nothing Then Return False

            ' A posting range can be browsed only when its metadata names a browse column or
            ' carries a browse object.
            If String.IsNullOrWhiteSpace(_postingExcelMeta.ExcelData.BrowseColumn) And _postingExcelMeta.ExcelData.BrowseObject Is Nothing Then
                Return False
            End If

            Return True
        Else
            Return Result
        End If
    End Function

    ''' <summary>
    ''' For a cell found through the posting sheet's ranges, the range's browse object is set up and
    ''' shown from here, and the method returns Nothing in both branches. Other cells get the base
    ''' class's browse.
    ''' </summary>
    Protected Overrides Function CreateBrowseObject(ByVal enteredValue As String, ByVal filterIfOneFound As Boolean) As Types.Interfaces.IBrowse
        Dim retVal As Browses.IBrowse

        If _postingExcelMeta Is Nothing Then Return MyBase.CreateBrowseObject(enteredValue, filterIfOneFound)

        CustomSpreadSheetObjProvider.DefineRanges()

        'Return the range when the item can be found in sheet A and sheet b when sheet A is active and vice versa
        If CustomSpreadSheetObjProvider.GetSpreadSheetIOAPI.ExcelMetaData.Contains(_postingExcelMeta.PropertyName.FullName) Then
            retVal = _postingExcelMeta.ExcelData.BrowseObject
            retVal.SpreadsheetIOAPI = CustomSpreadSheetObjProvider.GetSpreadSheetIOAPI
            retVal.Index = OffsetInBrowseRange
            retVal.CurrentRange = _postingExcelMeta
            retVal.EnteredValue = enteredValue
            retVal.DontFilterIfOneFound = filterIfOneFound
            retVal.IsFastEntry = SpreadsheetAPI.CheckFastEntry AndAlso IsFastEntry
            retVal.ProgressPublisher = TryCast(Me, DTO.Base.Interfaces.IProgressPublisher)
            ' Multi-selection is allowed only when the posting range spans more than one cell.
            retVal.UseMultiSelection = CustomSpreadSheetObjProvider.GetSpreadSheetIOAPI.RangeGroupStatus.StatusList(_postingExcelMeta.PropertyName.FullName).RangeSize > 1
            retVal.ProgramName = ProgramName

            ' A browse of the posting sheet is shown here: the base shows the sheet's own browses.
            retVal.DisplayBrowse()
            Return Nothing
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Runs the adjustment calculation without creating a journal. The audit sheet is created only
    ''' if the user ticks it in the confirmation dialog.
    ''' </summary>
    Public Sub TrialAdjustments()
        ValidateRanges()
        Dim AdjustmentForm As New ConfirmAdjustmentsForm
        AdjustmentForm.ShowDialog()

        If AdjustmentForm.VMAsType(Of ConfirmAdjustmentsViewModel).Result = Global.Prilelia.Wpf.Enums.MessageBoxWindowResult.Yes Then
            CalculateAdjustments(CType(CurrentApplication, Excel.Application).ActiveWorkbook, False, AdjustmentForm.VMAsType(Of ConfirmAdjustmentsViewModel).GenerateAuditSheet)
        End If

    End Sub

    ''' <summary>
    ''' Reads the posting sheet's transactions and turns each one into a pair of adjustment lines.
    ''' It then writes the total per posting code into the Adjustments column of the "Analyser"
    ''' sheet and, when asked, lays out an audit sheet listing every line. Returns the adjustment
    ''' lines, or Nothing if the audit sheet cannot be created.
    ''' </summary>
    Private Function CalculateAdjustments(ByVal wrk As Excel.Workbook, bCreateJournal As Boolean, bCreateAudit As Boolean) As PostingTransactionBaseDTO
        CustomSpreadSheetObjProvider.DefineRanges()

        Dim trans As New List(Of PostingTransactionDTO)
        Dim sheetDTO = CustomSpreadSheetObjProvider.GetSpreadSheetIOAPI.LoadSheet(Of PostingTransactionBaseDTO)
        Dim adjustmentDTO As New PostingTransactionBaseDTO
        Dim adjustmentTotal As Dictionary(Of String, Double)
        Dim CodeRowCount As Integer
        Dim CodePropertyName As String
        Dim ExcelMeta As Types.MetaData.ExcelMetaDataField

        ' Only rows with a posting code and a positive value are used. Each gives two lines of
        ' equal size and opposite sign, so every pair nets to zero. For example, value 100 with
        ' actual code A and posting code B gives A +100 and B -100.
        For Each dto As PostingTransactionDTO In sheetDTO.NewTransactionList
            If Not dto Is Nothing Then
                If Not String.IsNullOrWhiteSpace(dto.PostingCode) Then
                    If dto.TransactionValue IsNot Nothing Then
                        If dto.TransactionValue > 0 Then
                            'Create Pos
                            adjustmentDTO.NewTransactionList.Add(CreateAdjustmentDTO(dto, False))
                            'Create Neg
                            adjustmentDTO.NewTransactionList.Add(CreateAdjustmentDTO(dto, True))
                        End If
                    End If
                End If
            End If
        Next

        ' The "Analyser" sheet is activated and its ranges redefined so that the writes below go
        ' to it and not to the posting sheet; if no sheet has that name, the active sheet is used.
        For Each ws As Excel.Worksheet In CType(CurrentApplication, Excel.Application).ActiveWorkbook.Worksheets
            If ws.Name = "Analyser" Then
                ws.Activate()
                Exit For
            End If
        Next

        DefineRanges()
        ValidateRanges()

        adjustmentTotal = New Dictionary(Of String, Double)

        ' Sums the lines per posting code. Continuing the example, a second row moving 50 from A
        ' to C gives totals A 150, B -100 and C -50. Value is safe to read here because only rows
        ' with a value were added.
        For Each i In adjustmentDTO.NewTransactionList.GroupBy(Function(x) x.PostingCode)
            adjustmentTotal.Add(i.Key, i.Sum(Function(x) x.TransactionValue.Value))
        Next

        CodeRowCount = SpreadsheetIOAPI.GetRowCount(ExcelMetaData(MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(d) d.Code)).RangeName)
        CodePropertyName = MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.Code)
        ExcelMeta = ExcelMetaData.Item(Of BudgetActualsDTO)(Function(x) x.Adjustments)

        ' Every row of the Code column whose code has a total gets that total in the Adjustments
        ' column; rows whose code has no total are left untouched.
        For i As Integer = 1 To CodeRowCount
            Dim code = SpreadsheetIOAPI.GetValue(i, CodePropertyName)
            If code IsNot Nothing AndAlso adjustmentTotal.ContainsKey(code.ToString) Then
                SpreadsheetIOAPI.PutValue(i, ExcelMeta, adjustmentTotal(code.ToString))
            End If
        Next

        If bCreateAudit Then
            If adjustmentDTO.NewTransactionList.Count > 0 Then
                Dim api As ISpreadsheetAPI = CustomSpreadSheetObjProvider.GetSpreadSheetIOAPI.SpreadsheetAPI
                ' The audit sheet is named after the actual posting code of the first line. A
                ' False from CreateWorksheet stops the method, which then returns Nothing.
                If api.CreateWorksheet($"Analyse_{adjustmentDTO.NewTransactionList.First.ActualTransactionDTO.PostingCode}", "AdjustmentDetails") = False Then Return Nothing
                Dim GrpDetails As New Global.Prilelia.API.Types.MetaData.GroupMetaData
                GrpDetails.DTOType = GetType(PostingTransactionDTO)
                GrpDetails.Level = 1
                GrpDetails.TypeName = GetType(PostingTransactionDTO).Name

                Dim Rng As Excel.Range
                Rng = CType(ActiveSheet, Excel.Worksheet).Range("A2", Type.Missing)
                Dim Designer As Designer.ExtendedRangeAttributes = ExConfiguration.GetDesignerSettings
                Dim LastRange As ExcelInterface.RangeDetailsDTO = Nothing
                Rng.Activate()

                ' Lays out each range whose display group ends in "AdjustmentGroup", one after
                ' another, each sized to the number of lines. Each heading is swapped for the
                ' DTO's Description text while the range is added, then restored so the shared
                ' metadata keeps its own heading.
                For Each exmeta As ExcelMetaDataField In CustomSpreadSheetObjProvider.GetSpreadSheetIOAPI.ExcelMetaData.Where(Function(e) e.ExcelData.DisplayGroup.EndsWith("AdjustmentGroup"))
                    Dim Heading As String = exmeta.ExcelData.RangeHeading
                    exmeta.ExcelData.RangeHeading = GetRangeHeading(exmeta)

                    LastRange = api.AddSelectedRangeToSpreadsheet(exmeta, adjustmentDTO.NewTransactionList.Count, Designer)
                    exmeta.ExcelData.RangeHeading = Heading
                    api.FocusToNextCell(LastRange)
                Next

                ' The ranges are redefined after the new ranges are added so that PutDTOToSheet
                ' can find them.
                CustomSpreadSheetObjProvider.DefineRanges()
                CustomSpreadSheetObjProvider.GetSpreadSheetIOAPI.PutDTOToSheet(adjustmentDTO)
            End If
        End If

        Return adjustmentDTO
    End Function

    ''' <summary>
    ''' Fields whose KeyRoot contains a dot are taken as properties of the nested TransactionDTO,
    ''' and all others as properties of PostingTransactionDTO. The heading is that property's
    ''' Description attribute, or an empty string when it has none.
    ''' </summary>
    Private Function GetRangeHeading(excelMetaData As ExcelMetaDataField) As String
        If excelMetaData.KeyRoot.IndexOf("."c) >= 0 Then
            If GetType(TransactionDTO).GetProperty(excelMetaData.Name).IsDefined(GetType(DescriptionAttribute), False) Then
                Return CType(GetType(TransactionDTO).GetProperty(excelMetaData.Name).GetCustomAttribute(GetType(DescriptionAttribute)), DescriptionAttribute).Description
            End If
            Return String.Empty
        End If

        If GetType(PostingTransactionDTO).GetProperty(excelMetaData.Name).IsDefined(GetType(DescriptionAttribute), False) Then
            Return CType(GetType(PostingTransactionDTO).GetProperty(excelMetaData.Name).GetCustomAttribute(GetType(DescriptionAttribute)), DescriptionAttribute).Description
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Builds one side of an adjustment pair on a copy of the actual transaction. The negated side
    ''' takes the row's posting code and analysis codes; the other side keeps the actual
    ''' transaction's posting code and analysis codes.
    ''' </summary>
    Private Function CreateAdjustmentDTO(dto As PostingTransactionDTO, isAdjustmentDto As Boolean) As PostingTransactionDTO
        Dim adjDTO As New PostingTransactionDTO
        Dim actDTO As New TransactionDTO

        actDTO.CopyFrom(dto.ActualTransactionDTO)
        adjDTO.ActualTransactionDTO = actDTO

        If isAdjustmentDto Then
            adjDTO.ActualTransactionDTO.Analysis1 = dto.Analysis1
            adjDTO.ActualTransactionDTO.Analysis2 = dto.Analysis2
            adjDTO.ActualTransactionDTO.Analysis3 = dto.Analysis3
            adjDTO.PostingCode = dto.PostingCode
            adjDTO.TransactionValue = dto.TransactionValue * -1
        Else
            adjDTO.PostingCode = dto.ActualTransactionDTO.PostingCode
            adjDTO.TransactionValue = dto.TransactionValue
        End If
        ' A blank description falls back to "Adj. " followed by the actual transaction's posting
        ' code, on both sides of the pair.
        adjDTO.Description = If(Not String.IsNullOrWhiteSpace(dto.Description), dto.Description, $"Adj. {dto.ActualTransactionDTO.PostingCode}")
        Return adjDTO
    End Function

    ''' <summary>
    ''' Downloads actuals for the drilled codes for a single year and sums OpeningYearBalance over
    ''' them. Only rows whose AccountType is "B" assign Balance.
    ''' </summary>
    Private Function GetOpeningBalance(ByVal colCodeList As List(Of CodeListItem), balType As OpeningBalanceType) As Double
        Dim ObjParams As New BudgetActualsDownloadParams
        Dim ColBalances As List(Of BudgetActualsDTO)
        Dim strNoBudgets As String
        Dim Balance As BalancesDTO

        Select Case balType
            Case OpeningBalanceType.PreviousYear
                ObjParams.LastYearsActualsRequired = True
            Case OpeningBalanceType.CurrentYear
                ObjParams.ThisYearsActualsRequired = True
            Case OpeningBalanceType.FutureYear
                ObjParams.NextYearsActualsRequired = True
        End Select

        ' The budget list is NUM_BUDGETS entries long, all left unset.
        Dim NumberOfBudgets(NUM_BUDGETS - 1) As String

        ObjParams.Budgets = NumberOfBudgets.ToList
        ColBalances = BudgetActualsAPI.DownloadPostingCodesFromList(ObjParams, colCodeList)

        Dim OpeningBalance As Double = 0.0
        Dim Actual As BudgetActualsDTO

        Balance = Nothing
        For Each Actual In ColBalances
            strNoBudgets = String.Empty
            ' PreviousYear reads each row's CurrentYearActuals and CurrentYear reads its
            ' PreviousYearActuals. FutureYear assigns no balance here.
            If balType = OpeningBalanceType.PreviousYear Then
                If Actual.AccountType = "B" Then
                    Balance = Actual.CurrentYearActuals
                End If
            ElseIf balType = OpeningBalanceType.CurrentYear Then
                If Actual.AccountType = "B" Then
                    Balance = Actual.PreviousYearActuals
                End If
            End If

            If Balance IsNot Nothing Then
                If Balance IsNot Nothing Then
                    OpeningBalance += CDbl(Balance.OpeningYearBalance)
                End If
            End If

        Next

        Return OpeningBalance
    End Function

    ''' <summary>
    ''' Uses First, so a key missing from the system keys raises InvalidOperationException instead
    ''' of returning Nothing.
    ''' </summary>
    Private Function GetSystemKeyValue(ByVal key As String) As String
        Return (From x As KeyValueDTO In [FinanceBrowseAPI].GetSystemKeys Where x.Key = key).First.Value
    End Function

    ''' <summary>
    ''' True only for the text "YES" in any letter case; a blank value gives False.
    ''' </summary>
    Private Function GetBooleanSystemKey(ByVal key As String) As Boolean
        Dim Result As Boolean
        Dim BooleanString As String

        BooleanString = GetSystemKeyValue(key)
        If Not String.IsNullOrWhiteSpace(BooleanString) Then
            Result = (BooleanString.ToUpper = "YES")
        Else
            Result = False
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Expands NLYEAR to four digits, subtracts one and keeps the last two characters. For example,
    ''' "24" becomes 2024, then 2023, and Str gives " 2023", so the result is "23".
    ''' </summary>
    Private Function PreviousYear() As String
        'Get current year 2 digit one less
        Dim PrevYear As String = Right(Str(CType(DateToCen((From x As KeyValueDTO In [FinanceBrowseAPI].GetSystemKeys Where x.Key = "NLYEAR").First.Value), Integer) - 1), 2)
        Return PrevYear

    End Function

    ''' <summary>
    ''' Same as PreviousYear but adds one: "24" becomes 2024, then 2025, giving "25"; "99" becomes
    ''' 1999, then 2000, giving "00".
    ''' </summary>
    Private Function NextYear() As String
        'Get current year 2 digit one more
        Dim NxtYear As String = Right(Str(CType((DateToCen(GetSystemKeyValue("NLYEAR"))), Integer) + 1), 2)
        Return NxtYear
    End Function

    ''' <summary>
    ''' Only two-character values get a century. Values below 50 get "20" in front and all others
    ''' "19", so "49" becomes "2049" and "50" becomes "1950". Values of any other length are
    ''' returned unchanged.
    ''' </summary>
    Public Function DateToCen(ByVal sDate As String) As String
        If Len(sDate) = 2 Then
            If CType(sDate, Integer) < 50 Then
                Return "20" & sDate
            Else
                Return "19" & sDate
            End If
        Else
            Return sDate
        End If
    End Function

    ''' <summary>
    ''' Copies the start and end posting codes, cost centres and account codes from the first row of
    ''' the parameter ranges into the dialog model. A missing end takes the start value. Returns
    ''' True when any start code was found.
    ''' </summary>
    Private Function SetDefaultsFromSheet(ByRef oPostcodeRanges As BudgetDownloadView) As Boolean

        Dim Result As Boolean
        Dim MappedColumn As String = String.Empty

        Result = False
        If GetRangeValue(Of BudgetActualsDownloadParams)(1, MappedColumn, Function(x) x.StartPostCode) Then
            oPostcodeRanges.StartPostCode = MappedColumn
            oPostcodeRanges.EndPostCode = oPostcodeRanges.StartPostCode
            Result = True
            ' For posting codes, a missing end clears EndPostCode. Cost centres and account codes
            ' instead keep the start value as their end.
            If GetRangeValue(Of BudgetActualsDownloadParams)(1, MappedColumn, Function(x) x.EndPostCode) Then
                oPostcodeRanges.EndPostCode = MappedColumn
            Else
                oPostcodeRanges.EndPostCode = Nothing
            End If
        Else
            oPostcodeRanges.EndPostCode = Nothing
            oPostcodeRanges.StartPostCode = Nothing
        End If

        ' The YTD period always comes from the NLPERIOD system key here, whatever the sheet holds.
        oPostcodeRanges.YTDPeriod = GetYTDPeriod()
        oPostcodeRanges.EndCostCentre = Nothing
        oPostcodeRanges.StartCostCentre = Nothing

        If GetRangeValue(Of BudgetActualsDownloadParams)(1, MappedColumn, Function(x) x.StartCostCentre) Then
            oPostcodeRanges.StartCostCentre = MappedColumn
            oPostcodeRanges.EndCostCentre = oPostcodeRanges.StartCostCentre
            Result = True
            If GetRangeValue(Of BudgetActualsDownloadParams)(1, MappedColumn, Function(x) x.EndCostCentre) Then
                oPostcodeRanges.EndCostCentre = MappedColumn
            End If
        End If

        oPostcodeRanges.StartAccountCode = Nothing
        oPostcodeRanges.EndAccountCode = Nothing

        If GetRangeValue(Of BudgetActualsDownloadParams)(1, MappedColumn, Function(x) x.StartAccountCode) Then
            oPostcodeRanges.StartAccountCode = MappedColumn
            oPostcodeRanges.EndAccountCode = oPostcodeRanges.StartAccountCode
            Result = True
            If GetRangeValue(Of BudgetActualsDownloadParams)(1, MappedColumn, Function(x) x.EndAccountCode) Then
                oPostcodeRanges.EndAccountCode = MappedColumn
            End If
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Sets result to the cell's text and returns True when that text is not blank. A blank or
    ''' empty cell leaves result as Nothing and returns False.
    ''' </summary>
    Private Function GetRangeValue(Of T)(ByVal index As Integer, ByRef result As String, ByVal expression As Expression(Of Func(Of T, Object))) As Boolean
        Dim Value As String
        Dim Result2 As Boolean

        Value = Convert.ToString(SpreadsheetIOAPI.GetValue(Of T)(1, expression))
        result = Nothing
        If Not String.IsNullOrWhiteSpace(Value) Then
            result = Value
            Result2 = True
        Else
            Result2 = False
        End If
        Return Result2
    End Function



    ''' <summary>
    ''' Checks only whether a range with this name exists in the workbook; the range's contents are
    ''' not read.
    ''' </summary>
    Private Function ActualsRequired(ByVal rangeName As String) As Boolean
        Return SpreadsheetIO.RangeExistsOnWorkbook(rangeName)
    End Function

    Private Function DoCostCentre() As Boolean
        'works out whether CostCentres should be followed
        Return True
    End Function

    ''' <summary>
    ''' Builds one "column symbol value" clause per condition and joins them with " and "; an empty
    ''' list gives an empty string. Values are formatted with the invariant culture, so decimals
    ''' always use a point.
    ''' </summary>
    Private Function AddAdditionSelectionSQL(ByVal ytdPeriod As String, conditions As List(Of Condition)) As String
        Return String.Join(" and ", conditions.Select(Function(c) $"{MappedColumn(c.Field, ytdPeriod)} {c.ConditionSymbol} {c.Value.ToString(Globalization.CultureInfo.InvariantCulture)}"))
    End Function


    Private ytdPerid As String

    ''' <summary>
    ''' Looked up once and cached. A missing NLPERIOD key caches an empty string, so later calls do
    ''' not query the system keys again.
    ''' </summary>
    Public Function GetYTDPeriod() As String
        If ytdPerid Is Nothing Then
            Dim YTDPeriod As KeyValueDTO = (From s As KeyValueDTO In [FinanceBrowseAPI].GetSystemKeys Where s.Key = "NLPERIOD" _
                         Select s).FirstOrDefault
            ytdPerid = If(YTDPeriod Is Nothing, String.Empty, YTDPeriod.Value)
        End If
        Return ytdPerid
    End Function

    ''' <summary>
    ''' Turns a range name into the SQL column expression used in the download filter. Summed
    ''' columns list one column per period. For example, with LASTPERIOD 3,
    ''' CurrentYearActuals.YearTotal gives "period_actual01 + period_actual02 + period_actual03".
    ''' </summary>
    Private Function MappedColumn(sRangeName As String, sYTDPeriod As String) As String
        Dim sMappedColumn As String
        Dim sSQL As String = String.Empty
        Dim iPeriod As Integer
        Dim LastPeriod As Short = 0

        Dim LastPeriodDTO As KeyValueDTO = (From s As KeyValueDTO In [FinanceBrowseAPI].GetSystemKeys Where s.Key = "LASTPERIOD" _
                     Select s).FirstOrDefault

        ' Without a LASTPERIOD key, LastPeriod stays 0, so the full-year sums produce no period
        ' columns.
        If LastPeriodDTO IsNot Nothing Then LastPeriod = Convert.ToInt16(LastPeriodDTO.Value)
        Dim propName As String = ExcelMetaData.First(Function(e) e.RangeName = sRangeName).PropertyName.FullName

        If propName = MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.CurrentYearActuals.YearTotal) Then
            For iPeriod = 1 To LastPeriod
                If Not String.IsNullOrWhiteSpace(sSQL) Then
                    sSQL += " + "
                End If
                sSQL += "period_actual" & Format(iPeriod, "00")
            Next
        ElseIf propName = MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.CurrentYearActuals.YearToDateBalance) Then
            sSQL = String.Empty
            For iPeriod = 1 To CType(sYTDPeriod, Integer)
                ' In Visual Basic, comparing a string with Nothing treats Nothing as an empty
                ' string, so this tests whether anything has been appended yet.
                If sSQL <> Nothing Then
                    sSQL += " + "
                End If
                sSQL += "period_actual" & Format(iPeriod, "00")
            Next
            sSQL += " + opening_year_bal"
        ElseIf propName = MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.PreviousYearActuals.YearTotal) Then
            sSQL = Nothing
            For iPeriod = 1 To LastPeriod
                If sSQL <> Nothing Then
                    sSQL += " + "
                End If
                sSQL += " + prev_year_moveme" & Format(iPeriod, "00")
            Next
        ElseIf propName = MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.PreviousYearActuals.YearToDateBalance) Then
            sSQL = Nothing
            For iPeriod = 1 To CType(sYTDPeriod, Integer)
                If sSQL <> Nothing Then
                    sSQL += " + "
                End If
                sSQL += "prev_year_moveme" & Format(iPeriod, "00")
            Next
            sSQL += " + prev_year_open_bal"
        ElseIf propName = MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.Budgets) Then
            sSQL = Nothing
            For iPeriod = 1 To LastPeriod
                If sSQL <> Nothing Then
                    sSQL += " + "
                End If
                sSQL += "base_amount" & Format(iPeriod, "00")
            Next
        ElseIf propName = MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.CurrentYearActuals.CurrentPeriodBalance) Then
            ' The single-period columns use just the given period, formatted as two digits.
            sSQL = "period_actual" & Format(CType(sYTDPeriod, Integer), "00")
        ElseIf propName = MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.PreviousYearActuals.CurrentPeriodBalance) Then
            sSQL = "prev_year_moveme" & Format(CType(sYTDPeriod, Integer), "00")
        ElseIf propName = MetaData.Utils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.PreviousYearMovement.PeriodIndex) Then
            sSQL = "prev_year_moveme" & Format(CType(sYTDPeriod, Integer), "00")
        Else
            sSQL = (From exmeta As Types.MetaData.ExcelMetaDataField In ExcelMetaData Where exmeta.RangeName = sRangeName).First.ExcelData.PreviousVersionRangeName
        End If

        sMappedColumn = sSQL
        Return sMappedColumn
    End Function

    ''' <summary>
    ''' The ranges are redefined first so that the base validation checks the active sheet's current
    ''' layout.
    ''' </summary>
    Public Overrides Function ValidateRanges() As IList(Of DTO.Base.ErrorMessageDTO)
        DefineRanges()
        Return MyBase.ValidateRanges()
    End Function

    Public Sub AdjustmentJournal()
        SaveBatch()
    End Sub

    ''' <summary>
    ''' After a journal is saved, the sheet is renamed to the first journal's item number; a blank
    ''' item number leaves the name unchanged.
    ''' </summary>
    Protected Overrides Sub UpdateSheetAfterSave(batchDTO As IMainBusinessObject)
        Dim nlJournalBase As NLJournalBaseDTO = TryCast(batchDTO, NLJournalBaseDTO)
        If nlJournalBase IsNot Nothing AndAlso nlJournalBase.NLJournalsList.Count > 0 AndAlso Not String.IsNullOrWhiteSpace(nlJournalBase.NLJournalsList(0).ItemNo) Then
            SpreadsheetAPI.RenameSheet(nlJournalBase.NLJournalsList(0).ItemNo)
        End If
    End Sub

    Protected Overrides Sub AddExcelMetaData(ByVal apiMetadata As MetaDataDefinition)
        'nop
    End Sub

    ''' <summary>
    ''' Opens the confirmation dialog with the audit sheet forced on and the option locked. On Yes,
    ''' it calculates the adjustments and wraps them in an NL journal; on any other answer it
    ''' returns Nothing.
    ''' </summary>
    Protected Overrides Function LoadSheet() As IMainBusinessObject
        Dim AdjustmentForm As New ConfirmAdjustmentsForm
        AdjustmentForm.VMAsType(Of ConfirmAdjustmentsViewModel).IsEnabled = False
        AdjustmentForm.VMAsType(Of ConfirmAdjustmentsViewModel).GenerateAuditSheet = True
        AdjustmentForm.ShowDialog()

        If AdjustmentForm.VMAsType(Of ConfirmAdjustmentsViewModel).Result = Global.Prilelia.Wpf.Enums.MessageBoxWindowResult.Yes Then
            Dim basePostingTransDTO As PostingTransactionBaseDTO
            basePostingTransDTO = CalculateAdjustments(CType(CurrentApplication, Excel.Application).ActiveWorkbook, True, AdjustmentForm.VMAsType(Of ConfirmAdjustmentsViewModel).GenerateAuditSheet)
            Return AdjustmentJournal(basePostingTransDTO)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>The NL journal of the adjustments, dated and numbered as the user confirms it.</summary>
    Private Function AdjustmentJournal(basePostingTransDTO As PostingTransactionBaseDTO) As IMainBusinessObject
            Dim nlJournalBaseDTO As New NLJournalBaseDTO
            Dim nlJournalDTO As New NLJournalDTO
            ' One journal holds every adjustment line as a detail line, under this fixed
            ' description.
            nlJournalDTO.Description = "Adjustment Journal "

            ' The NLEFFDATE, NLADJOPEN and NLOPENPOST system keys decide whether an effective date
            ' can be entered and whether adjustment and opening-balance journals are allowed.
            Dim FrmConfirmSave As New FrmConfirmSave With {
                .DateFormat = DateTimePickerFormat.Long,
                .IsInputEffectiveDate = GetBooleanSystemKey("NLEFFDATE"),
                .AdjustmentJournalAllowed = GetBooleanSystemKey("NLADJOPEN"),
                .OpeningBalanceJournalAllowed = GetBooleanSystemKey("NLOPENPOST"),
                .NLJrnDTO = nlJournalDTO
            }

            Dim CompanyName As String = CompanyNameProvider.GetCurrentCompanyName
            FrmConfirmSave.Display(CompanyName)

            ' Cancelling the save dialog returns Nothing, and BusinessDTO is left unchanged.
            If FrmConfirmSave.OKSelected = False Then Return Nothing

            ' Each adjustment line becomes a detail line with its value, description, nominal code
            ' and the three analysis codes of its transaction.
            For Each pTransDTO In basePostingTransDTO.NewTransactionList
                Dim nlJournalDetailDTO As New NLJournalDetailDTO
                nlJournalDetailDTO.TransactionValue = pTransDTO.TransactionValue
                nlJournalDetailDTO.Description = pTransDTO.Description
                nlJournalDetailDTO.AnalysisCodes.Code1 = pTransDTO.ActualTransactionDTO.Analysis1
                nlJournalDetailDTO.AnalysisCodes.Code2 = pTransDTO.ActualTransactionDTO.Analysis2
                nlJournalDetailDTO.AnalysisCodes.Code3 = pTransDTO.ActualTransactionDTO.Analysis3
                nlJournalDetailDTO.NominalCode = pTransDTO.PostingCode
                nlJournalDTO.NLJournalDetailList.Add(nlJournalDetailDTO)
            Next pTransDTO

            nlJournalBaseDTO.NLJournalsList.Add(nlJournalDTO)

            ' Stored in BusinessDTO so that SavedMessage can report this journal's item number.
            BusinessDTO = nlJournalBaseDTO
            Return nlJournalBaseDTO
    End Function

    ''' <summary>
    ''' Subscribes to the metadata's array-range event so that each array element's range names can
    ''' be adjusted as it is created.
    ''' </summary>
    Public Sub New(budgetActualsApi As IBudgetActualsAPI, excelMetaData As ExcelMetaData)
        MyBase.New(budgetActualsApi)
        AddHandler excelMetaData.OnCreateArrayRange, AddressOf OnCreateArrayRange
    End Sub

    ''' <summary>
    ''' Renames the range names that array elements are given. The first branch handles
    ''' "down_budget_period" names and the second strips a trailing "1" from certain budget and
    ''' balance names. When the current range name is of the same kind, it is given the new name as
    ''' well.
    ''' </summary>
    Private Sub OnCreateArrayRange(exmeta As ExcelMetaDataField, arrayElement As Integer)
        Dim rng As String = exmeta.ExcelData.PreviousVersionRangeName
        ' Applies only when the character straight after the 18-character prefix is a "1".
        ' Substring(19) drops that "1", so "down_budget_period105" becomes "down_budget_period05".
        If rng.StartsWith("down_budget_period") AndAlso rng.IndexOf("1") = NUM_BUDGETS Then
            exmeta.ExcelData.PreviousVersionRangeName = $"down_budget_period{rng.Substring(19)}"
            If exmeta.RangeName.StartsWith("down_budget_period") Then
                exmeta.RangeName = exmeta.ExcelData.PreviousVersionRangeName
            End If
        Else
            If rng.Contains("current_per_budget") OrElse rng.Contains("ytd_budget") OrElse rng.Contains("annual_budget") OrElse rng.Contains("down_opening_bal") OrElse rng.Contains("down_adjustment") OrElse rng.Contains("budget_code") OrElse rng.Contains("budget_desc") Then  'Amend field names to remove index
                ' The "1" is removed only when the last two characters are not both digits or
                ' spaces, so "annual_budget1" becomes "annual_budget", while "annual_budget11" is
                ' left as it is.
                Dim lastTwoChars = rng.Substring(rng.Length - 2)
                If Not Regex.IsMatch(lastTwoChars, "^[0-9 ]+$") Then
                    If lastTwoChars.Last = "1" Then
                        exmeta.ExcelData.PreviousVersionRangeName = rng.Substring(0, rng.Length - 1)
                        If exmeta.RangeName.Contains("current_per_budget") OrElse exmeta.RangeName.Contains("ytd_budget") OrElse exmeta.RangeName.Contains("annual_budget") OrElse exmeta.RangeName.Contains("down_opening_bal") OrElse exmeta.RangeName.Contains("down_adjustment") OrElse rng.Contains("budget_code") OrElse rng.Contains("budget_desc") Then
                            exmeta.RangeName = exmeta.ExcelData.PreviousVersionRangeName
                        End If
                    End If
                End If
            End If
        End If
    End Sub

End Class
