' Builds the Excel metadata that maps budget-and-actuals data onto worksheet groups and named
' fields. GetMetaData first registers the display groups, then the nominal account fields, then
' three actuals column sets through AddPeriods, then the download parameters, and last a Budgets
' array whose per-budget columns also come from AddPeriods. Almost every field gets a
' PreviousVersionRangeName, which pairs it with the range name an older workbook layout used.
' NominalCodeBrowse is read only while GetMetaData runs. CreateAdjustmentMetaData stands apart: it
' adds hidden adjustment-posting fields to whatever list the caller passes in.
Option Explicit On

Imports Prilelia.IxleVo.Finance.Types.BudgetActuals
Imports Prilelia.Excelerator.Types.MetaData
Imports Prilelia.Excelerator.IxleVo.Finance
Imports Prilelia.Excelerator.Browses

Public Class ExcelMetaDataSource
    Inherits IxleVo.Finance.ExcelMetaDataSourceBase

#Region "Declarations"
    
    ''' <summary>
    ''' These keys name a group heading in GetMetaData and are also passed to AddPeriods as the
    ''' group of that set's period fields, so each key ties a heading to its columns.
    ''' </summary>
    Friend Const CYA As String = "CurrentYearActuals"
    Friend Const FYA As String = "FutureYearActuals"
    Friend Const PYA As String = "PreviousYearActuals"
    ''' <summary>
    ''' Group key shared by the "Download Parameters" heading and every field that
    ''' AddDownloadParameters adds.
    ''' </summary>
    Private Const DownloadParameters As String = "DownloadParams"
    Private Const BUDGETS As String = "Budgets"

    ''' <summary>
    ''' Chooses which fixed set of balance columns AddPeriods emits and which legacy prefix its
    ''' eighteen period columns get.
    ''' </summary>
    Public Enum PeriodType
        Budget
        Current
        Future
        Previous
    End Enum

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Assigned to the Code field's BrowseObject when GetMetaData builds it. A later change does
    ''' not reach metadata that has already been built.
    ''' </summary>
    Public Property NominalCodeBrowse As Types.Interfaces.IBrowse


#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Builds a new ExcelBasicMetaData on each call. The headings go in first, then the scalar
    ''' fields, then the Budgets array section.
    ''' </summary>
    Public Overrides Function GetMetaData() As ExcelBasicMetaData

        Dim excelMetaData As New ExcelBasicMetaData()

        With excelMetaData.GroupHeadingsList
            ' Cleared first so the heading list holds only the groups added here, whatever the new
            ' object started with.
            .Clear()
            .Add(New ExcelDisplayGroup(CYA, "Current Year Actuals Download From Sage"))
            .Add(New ExcelDisplayGroup(PYA, "Previous Year Actuals Download From Sage"))
            .Add(New ExcelDisplayGroup(FYA, "Future Year Actuals Download From Sage"))
            .Add(New ExcelDisplayGroup(BUDGETS, BUDGETS))

            ' Adds eighteen sub-group headings, each passing Budgets as its last argument. For
            ' example, i = 3 gives key "Budget3" and text "Budgets_3".
            For i As Integer = 1 To 18
                .Add(New ExcelDisplayGroup("Budget" & i.ToString, String.Format("{0}_{1}", BUDGETS, i.ToString), BUDGETS))
            Next

            .Add(New ExcelDisplayGroup(DownloadParameters, "Download Parameters"))
        End With

        With excelMetaData.MetaDataFields

            ' Set on the list before any of the fields below are added.
            .DefaultAddDownloadOnly = False

            ' The company field is declared on the base DTO, not on BudgetActualsDTO. Its
            ' BrowseColumn and legacy range name are both "sage_company".
            With .Add(Of BudgetActualBaseDTO)(Function(x) x.Company, 0, , "Sage Company")
                .BrowseColumn = "sage_company"
                .PreviousVersionRangeName = "sage_company"
            End With

            ' These account fields pass String.Empty where AddDownloadParameters passes its group
            ' name, so they are added without a named group.
            .Add(Of BudgetActualsDTO)(Function(d) d.Adjustments, , String.Empty).PreviousVersionRangeName = "adjustments"

            ' The only field given a browse object. It takes whatever NominalCodeBrowse holds at
            ' this moment, which may be Nothing.
            With .Add(Of BudgetActualsDTO)(Function(d) d.Code, , String.Empty)
                .BrowseObject = Me.NominalCodeBrowse
                .PreviousVersionRangeName = "nominal_code"
            End With

            .Add(Of BudgetActualsDTO)(Function(d) d.Description, , String.Empty).PreviousVersionRangeName = "nominal_code_desc"
            .Add(Of BudgetActualsDTO)(Function(d) d.AccountType, , String.Empty).PreviousVersionRangeName = "type"
            .Add(Of BudgetActualsDTO)(Function(d) d.Analysis1, , String.Empty).PreviousVersionRangeName = "analysis_1"
            .Add(Of BudgetActualsDTO)(Function(d) d.Analysis2, , String.Empty).PreviousVersionRangeName = "analysis_2"
            .Add(Of BudgetActualsDTO)(Function(d) d.Analysis3, , String.Empty).PreviousVersionRangeName = "analysis_3"

            ' The property path returned for CurrentYearActuals becomes the prefix of every field
            ' name AddPeriods builds, in the form path.CurrentPeriodBalance and path.Period01 to
            ' path.Period18.
            AddPeriods(ExUtils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.CurrentYearActuals), ExcelMetaDataSource.CYA, excelMetaData.MetaDataFields, ExcelMetaDataSource.PeriodType.Current)

            AddPeriods(ExUtils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.PreviousYearActuals), ExcelMetaDataSource.PYA, excelMetaData.MetaDataFields, ExcelMetaDataSource.PeriodType.Previous)

            AddPeriods(ExUtils.GetFullPropertyName(Of BudgetActualsDTO)(Function(x) x.FutureYearActuals), ExcelMetaDataSource.FYA, excelMetaData.MetaDataFields, ExcelMetaDataSource.PeriodType.Future)

            AddDownloadParameters(excelMetaData.MetaDataFields)

            ' The Budgets collection becomes an array section. The fields it holds are added to
            ' its own ExcelBasicMetaDataList instead of to MetaDataFields.
            With excelMetaData.ExcelArrayMetaDataList.Add(Of BudgetActualsDTO)(Function(x) x.Budgets)
                .SubGroup = "Budget"

                With .ExcelBasicMetaDataList
                    With .Add(Of ActualsBudgetDTO)(Function(x) x.BudgetCode, , "Budget")
                        ' Unlike the scalar fields, the legacy names inside the array keep a {0}
                        ' placeholder, as do all the Budget-type names built by AddPeriods.
                        .PreviousVersionRangeName = "budget_code{0}"
                    End With

                    With .Add(Of ActualsBudgetDTO)(Function(x) x.Description, , "Budget")
                        .PreviousVersionRangeName = "budget_desc{0}"
                    End With

                End With

                ' Passes the literal "ActualsBudgetDTO" as the name prefix instead of a resolved
                ' property path. The fields go into the array's list under the Budgets group.
                AddPeriods("ActualsBudgetDTO", ExcelMetaDataSource.BUDGETS, .ExcelBasicMetaDataList, ExcelMetaDataSource.PeriodType.Budget)

            End With

        End With

        Return excelMetaData

    End Function

    ''' <summary>
    ''' The constraint to PostingTransactionDTO lets the lambdas reach PostingCode and the nested
    ''' ActualTransactionDTO. All twelve fields get 1 in the second position and "AdjustmentGroup"
    ''' in the third, and each is hidden from the designer. GetMetaData never calls this method.
    ''' </summary>
    Public Sub CreateAdjustmentMetaData(Of TDTO As PostingTransactionDTO)(ByVal metaDataFields As MetaData.ExcelBasicMetaDataList)

        With metaDataFields
            .Add(Of TDTO)(Function(t) t.PostingCode, 1, "AdjustmentGroup", "Nominal Code").ShowInDesigner = False
            .Add(Of TDTO)(Function(t) t.TransactionValue, 1, "AdjustmentGroup", "Adjustment").ShowInDesigner = False
            .Add(Of TDTO)(Function(t) t.Description, 1, "AdjustmentGroup", "Description").ShowInDesigner = False

            ' From here on, values are read from the nested ActualTransactionDTO, which is why
            ' most of these captions start with "Orig".
            .Add(Of TDTO)(Function(t) t.ActualTransactionDTO.Analysis1, 1, "AdjustmentGroup", "Analysis1").ShowInDesigner = False
            .Add(Of TDTO)(Function(t) t.ActualTransactionDTO.Analysis2, 1, "AdjustmentGroup", "Analysis2").ShowInDesigner = False
            .Add(Of TDTO)(Function(t) t.ActualTransactionDTO.Analysis3, 1, "AdjustmentGroup", "Analysis3").ShowInDesigner = False

            .Add(Of TDTO)(Function(t) t.ActualTransactionDTO.PostingCode, 1, "AdjustmentGroup", "From Posting Code").ShowInDesigner = False
            .Add(Of TDTO)(Function(t) t.ActualTransactionDTO.JournalNumber, 1, "AdjustmentGroup", "Original Journal No").ShowInDesigner = False
            .Add(Of TDTO)(Function(t) t.ActualTransactionDTO.TransactionGroup, 1, "AdjustmentGroup", "Orig Trans Group").ShowInDesigner = False
            .Add(Of TDTO)(Function(t) t.ActualTransactionDTO.TransactionValue, 1, "AdjustmentGroup", "Orig Amount").ShowInDesigner = False
            .Add(Of TDTO)(Function(t) t.ActualTransactionDTO.Description, 1, "AdjustmentGroup", "Orig Description").ShowInDesigner = False
            .Add(Of TDTO)(Function(t) t.ActualTransactionDTO.Origin, 1, "AdjustmentGroup", "Orig Origin").ShowInDesigner = False
        End With

    End Sub

#End Region

#Region "Private Methods"
    
    ''' <summary>
    ''' Adds one fixed block of balance fields chosen by typeOfPeriod, then eighteen period fields.
    ''' Current adds 6 fixed fields, Previous 5, Future 3 and Budget 5, so a call adds 24, 23, 21 or
    ''' 23 fields. Every field is named prefix.Property, marked Detail, and given AddMirrorDownload
    ''' False and no override range name.
    ''' </summary>
    Private Sub AddPeriods(ByVal parentRangeName As String, ByVal group As String, ByVal metaDataFields As ExcelBasicMetaDataList, _
        ByVal typeOfPeriod As PeriodType)

        ' Set inside the Select Case and used by the period loop as the base of each legacy period
        ' name.
        Dim previousPeriodOldNameVersion As String = String.Empty

        With metaDataFields
            Select Case typeOfPeriod
                Case ExcelMetaDataSource.PeriodType.Current
                    .Add(New ExcelBasicMetaDataField(String.Format("{0}.CurrentPeriodBalance", parentRangeName), HeadDetailInd.Detail, Nothing, group) With {.AddMirrorDownload = False, _
                            .OverrideRangeName = Nothing, .PreviousVersionRangeName = "current_per_acutal"})
                    .Add(New ExcelBasicMetaDataField(String.Format("{0}.YearToDateBalance", parentRangeName), HeadDetailInd.Detail, Nothing, group) With {.AddMirrorDownload = False, _
                        .OverrideRangeName = Nothing, .PreviousVersionRangeName = "ytd_actuals"})
                    .Add(New ExcelBasicMetaDataField(String.Format("{0}.YearTotal", parentRangeName), HeadDetailInd.Detail, Nothing, group) With {.AddMirrorDownload = False, _
                           .OverrideRangeName = Nothing, .PreviousVersionRangeName = "total_year_move"})
                    .Add(New ExcelBasicMetaDataField(String.Format("{0}.CurrentBalance", parentRangeName), HeadDetailInd.Detail, Nothing, group) With {.AddMirrorDownload = False, _
                        .OverrideRangeName = Nothing, .PreviousVersionRangeName = "current_balance"})
                    .Add(New ExcelBasicMetaDataField(String.Format("{0}.OpeningYearBalance", parentRangeName), HeadDetailInd.Detail, Nothing, group) With {.AddMirrorDownload = False, _
                        .OverrideRangeName = Nothing, .PreviousVersionRangeName = "opening_year_bal"})
                    .Add(New ExcelBasicMetaDataField(String.Format("{0}.ClosingYearBalance", parentRangeName), HeadDetailInd.Detail, Nothing, group) With {.AddMirrorDownload = False, _
                        .OverrideRangeName = Nothing, .PreviousVersionRangeName = "closing_balance"})
                    ' Legacy base name for the eighteen current-year period columns.
                    previousPeriodOldNameVersion = "period_actual"
                Case ExcelMetaDataSource.PeriodType.Previous
                    .Add(New ExcelBasicMetaDataField(String.Format("{0}.CurrentPeriodBalance", parentRangeName), HeadDetailInd.Detail, Nothing, group) With {.AddMirrorDownload = False, _
                        .OverrideRangeName = Nothing, .PreviousVersionRangeName = "prev_curr_per_acutal"})
                    .Add(New ExcelBasicMetaDataField(String.Format("{0}.YearToDateBalance", parentRangeName), HeadDetailInd.Detail, Nothing, group) With {.AddMirrorDownload = False, _
                        .OverrideRangeName = Nothing, .PreviousVersionRangeName = "prev_ytd_actuals"})
                    .Add(New ExcelBasicMetaDataField(String.Format("{0}.YearTotal", parentRangeName), HeadDetailInd.Detail, Nothing, group) With {.AddMirrorDownload = False, _
                           .OverrideRangeName = Nothing, .PreviousVersionRangeName = "prev_total_year_move"})
                    .Add(New ExcelBasicMetaDataField(String.Format("{0}.OpeningYearBalance", parentRangeName), HeadDetailInd.Detail, Nothing, group) With {.AddMirrorDownload = False, _
                        .OverrideRangeName = Nothing, .PreviousVersionRangeName = "prev_year_open_bal"})
                    .Add(New ExcelBasicMetaDataField(String.Format("{0}.Adjustments", parentRangeName), HeadDetailInd.Detail, Nothing, group) With {.AddMirrorDownload = False, _
                        .OverrideRangeName = Nothing, .PreviousVersionRangeName = "prev_year_adj"})
                    ' Previous adds Adjustments, which Current lacks, but has no CurrentBalance or
                    ' ClosingYearBalance.
                    previousPeriodOldNameVersion = "prev_year_moveme"
                Case ExcelMetaDataSource.PeriodType.Future
                    .Add(New ExcelBasicMetaDataField(String.Format("{0}.CurrentPeriodBalance", parentRangeName), HeadDetailInd.Detail, Nothing, group) With {.AddMirrorDownload = False, _
                        .OverrideRangeName = Nothing, .PreviousVersionRangeName = "future_current_per_acutal"})
                    .Add(New ExcelBasicMetaDataField(String.Format("{0}.YearToDateBalance", parentRangeName), HeadDetailInd.Detail, Nothing, group) With {.AddMirrorDownload = False, _
                        .OverrideRangeName = Nothing, .PreviousVersionRangeName = "future_ytd_actuals"})
                    .Add(New ExcelBasicMetaDataField(String.Format("{0}.YearTotal", parentRangeName), HeadDetailInd.Detail, Nothing, group) With {.AddMirrorDownload = False, _
                        .OverrideRangeName = Nothing, .PreviousVersionRangeName = "future_total_year_move"})
                    ' Future adds only the period, year-to-date and year-total balances before its
                    ' periods.
                    previousPeriodOldNameVersion = "futr_year_moveme"
                Case ExcelMetaDataSource.PeriodType.Budget
                    .Add(New ExcelBasicMetaDataField(String.Format("{0}.CurrentPeriodBalance", parentRangeName), HeadDetailInd.Detail, Nothing, group) With {.AddMirrorDownload = False, _
                        .OverrideRangeName = Nothing, .PreviousVersionRangeName = "current_per_budget{0}"})
                    .Add(New ExcelBasicMetaDataField(String.Format("{0}.YearToDateBalance", parentRangeName), HeadDetailInd.Detail, Nothing, group) With {.AddMirrorDownload = False, _
                        .OverrideRangeName = Nothing, .PreviousVersionRangeName = "ytd_budget{0}"})
                    .Add(New ExcelBasicMetaDataField(String.Format("{0}.YearTotal", parentRangeName), HeadDetailInd.Detail, Nothing, group) With {.AddMirrorDownload = False, _
                        .OverrideRangeName = Nothing, .PreviousVersionRangeName = "annual_budget{0}"})
                    .Add(New ExcelBasicMetaDataField(String.Format("{0}.OpeningYearBalance", parentRangeName), HeadDetailInd.Detail, Nothing, group) With {.AddMirrorDownload = False, _
                        .OverrideRangeName = Nothing, .PreviousVersionRangeName = "down_opening_bal{0}"})
                    .Add(New ExcelBasicMetaDataField(String.Format("{0}.Adjustments", parentRangeName), HeadDetailInd.Detail, Nothing, group) With {.AddMirrorDownload = False, _
                        .OverrideRangeName = Nothing, .PreviousVersionRangeName = "down_adjustment{0}"})
                    ' The Budget prefix keeps its {0} placeholder, so period 5 gets the legacy
                    ' name "down_budget_period{0}05".
                    previousPeriodOldNameVersion = "down_budget_period{0}"
            End Select

            ' {1:D2} pads the index to two digits. For i = 7 with the Current prefix, the field
            ' name ends ".Period07" and the legacy name is "period_actual07". Both branches of the
            ' If build the same format, so the legacy name does not depend on typeOfPeriod.
            For i As Integer = 1 To 18

                .Add(New ExcelBasicMetaDataField(String.Format("{0}.Period{1:D2}", parentRangeName, i), HeadDetailInd.Detail, Nothing, group) With {.AddMirrorDownload = False, .OverrideRangeName = Nothing, _
                    .PreviousVersionRangeName = If(typeOfPeriod = ExcelMetaDataSource.PeriodType.Budget, String.Format("{0}{1:D2}", previousPeriodOldNameVersion, i), String.Format("{0}{1:D2}", previousPeriodOldNameVersion, i))})
            Next
        End With
    End Sub

    ''' <summary>
    ''' Adds six fields from BudgetActualsDownloadParams, as start/end pairs for post code, account
    ''' code and cost centre. Each goes in the Download Parameters group and has a "param_" legacy
    ''' name.
    ''' </summary>
    Private Sub AddDownloadParameters(ByVal metaDataFields As ExcelBasicMetaDataList)

        With metaDataFields
            .Add(Of BudgetActualsDownloadParams)(Function(d) d.StartPostCode, 0, DownloadParameters).PreviousVersionRangeName = "param_st_post"
            .Add(Of BudgetActualsDownloadParams)(Function(d) d.EndPostCode, 0, DownloadParameters).PreviousVersionRangeName = "param_end_post"
            .Add(Of BudgetActualsDownloadParams)(Function(d) d.StartAccountCode, 0, DownloadParameters).PreviousVersionRangeName = "param_st_account"
            .Add(Of BudgetActualsDownloadParams)(Function(d) d.EndAccountCode, 0, DownloadParameters).PreviousVersionRangeName = "param_end_account"
            .Add(Of BudgetActualsDownloadParams)(Function(d) d.StartCostCentre, 0, DownloadParameters).PreviousVersionRangeName = "param_st_cost"
            .Add(Of BudgetActualsDownloadParams)(Function(d) d.EndCostCentre, 0, DownloadParameters).PreviousVersionRangeName = "param_end_cost"
        End With

    End Sub

#End Region

End Class
