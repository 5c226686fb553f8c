' A generic base that moves financial batches between a spreadsheet and a finance API, with four
' flows: download, save, validate and VAT calculation. Download shows a batch list dialog, then
' DownloadSelectedBatch fetches the chosen batch and writes it to the sheet. CalculateVAT reads
' the sheet through LoadSheet, whose override chain stamps each batch with _calculateVAT and sets
' _vatFound, then sends the data to Save and copies the computed VAT back. Whether the sheet has a
' G/V indicator range decides between rewriting whole batches and writing only the VAT amounts of
' goods lines.
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.Exceptions
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.SpreadsheetInterface
Imports Prilelia.Wpf
Imports System.Windows.Forms
Imports System.Linq.Expressions

''' <summary>
''' TBase is the type read from the sheet, while TBatch, TItem and TDetail drive the casts and the
''' property-based range lookups against the sheet layout.
''' </summary>
Public MustInherit Class FinanceExceleratorBase(Of TBase As {IFinancialBase}, TBatch As {FinancialBatchDTO},
    TItem As {FinancialTransItemDTO}, TDetail As {FinancialTransDetailDTO})
    Inherits TransactionsExceleratorBase

    Public Delegate Sub BeforePopulateSheetOnDownloadEventHandler(ByVal batch As FinancialBatchDTO)
    ''' <summary>
    ''' Raised in DownloadSelectedBatch after the batch is fetched and any trimming is done, just
    ''' before it is written to the sheet, so handlers see the final batch.
    ''' </summary>
    Public Event BeforePopulateSheetOnDownload As BeforePopulateSheetOnDownloadEventHandler

    ''' <summary>
    ''' True while CalculateVAT runs, and copied onto every loaded batch by OverrideBatchValues;
    ''' SaveBatch and ValidateBatch set it to False before delegating, so a load for saving is never
    ''' stamped for VAT.
    ''' </summary>
    Protected _calculateVAT As Boolean
    Private _businessDTO As IMainBusinessObject
    ''' <summary>
    ''' Reset by CalculateVAT before loading and set by OverrideDetailValues when any detail already
    ''' carries VAT; it decides whether the user is asked before VAT is overwritten.
    ''' </summary>
    Private _vatFound As Boolean
#Region "Properties"
    Protected MustOverride ReadOnly Property OptionKeyBase As String

#End Region

    Public Sub New(ByVal financeAPI As IFinanceAPI)
        MyBase.New(financeAPI)
    End Sub

    Protected ReadOnly Property IgnoreZeroValueOptionKey As String
        Get
            ' Per-subclass key, e.g. a base of "Sales" gives "SalesIgnoreZeroValueLines";
            ' GetOptions registers this same key and LoadSheet reads it.
            Return OptionKeyBase + "IgnoreZeroValueLines"
        End Get

    End Property

#Region "Download"


    REM -> root region Download


    Protected Overridable ReadOnly Property DownloadTitle() As String
        Get
            Return "Download a batch"
        End Get
    End Property

    Protected Overridable ReadOnly Property DownloadStatus() As String
        Get
            ' Passed to GetBatches as the status filter for the batch list; subclasses override
            ' it.
            Return ""
        End Get
    End Property


    Public Overridable Sub DownloadInformation()
        Dim myDownload As New Download
        ' The ranges are defined and validated before the dialog opens, so a bad layout stops the
        ' download before a batch is chosen.
        DefineRanges()
        ValidateRanges()
        With myDownload
            .FinanceBatchList = CType(BusinessAPI, IFinanceAPI).GetBatches(DownloadStatus)
            Dim strCompanyName As String = ""
            Dim strTitle As String = DownloadTitle
            GetEnteredCompany(strCompanyName)
            ' A name from CompanyNameProvider, when one is set, replaces whatever
            ' GetEnteredCompany gave; a blank name leaves the title without the company suffix.
            If (CompanyNameProvider IsNot Nothing) Then
                strCompanyName = CompanyNameProvider.GetCurrentCompanyName
            End If
            If (Not String.IsNullOrWhiteSpace(strCompanyName)) Then
                strTitle += " (Company:" & strCompanyName & ")"
            End If
            .Title = strTitle
            .ShowDialog()
            ' A blank selection leaves the sheet untouched; the ranges are cleared only when a
            ' batch is about to be written.
            If Not String.IsNullOrWhiteSpace(.SelectedBatchNumber) Then
                REM --  got a batch.
                ClearAllRanges()
                DownloadSelectedBatch(.SelectedBatchNumber)
            End If
        End With
    End Sub

    Public Overridable Sub DownloadSelectedBatch(ByVal selectedBatch As String)

        Dim resultBatch As FinancialBatchDTO
        'Indicators set
        If (GoodsVATRangeExists()) Then
            resultBatch = CType(BusinessAPI, IFinanceAPI).GetDataforDownload(selectedBatch)
        Else
            resultBatch = CType(BusinessAPI, IFinanceAPI).GetDataforDownloadWithAllocate(selectedBatch)

            If resultBatch Is Nothing Then
                Throw New ExceleratorException("Batch " + selectedBatch + " not found")
            End If

            REM  mark to delete any line not Indicator
            For Each lineItem In resultBatch.Items
                lineItem.DeleteAllButGoodsLines()
            Next
            CheckAllDetailsCanBeDisplayed(CType(resultBatch, TBatch))
        End If

        ' Covers the GetDataforDownload path; the other path has already checked for Nothing
        ' before iterating Items.
        If (resultBatch Is Nothing) Then
            Throw New ExceleratorException(String.Format("Batch {0} not found", selectedBatch))
        End If

        RaiseEvent BeforePopulateSheetOnDownload(resultBatch)
        SpreadsheetIOAPI.PutDTOToSheet(resultBatch)
    End Sub

#End Region


#Region "Save the Batch"


    REM -> root region Save_Batch

    Public Overrides Function SaveBatch() As IMainBusinessObject
        _calculateVAT = False
        Return MyBase.SaveBatch
    End Function

    ''' <summary>
    ''' Data counts as found only when the base check passes and the batch list holds at least one
    ''' batch; a null list, null Batches or a zero count all give False.
    ''' </summary>
    Protected Overrides Function DataFoundOnSheet(ByVal sheetDTO As IMainBusinessObject) As Boolean
        If Not MyBase.DataFoundOnSheet(sheetDTO) Then
            Return False
        End If
        Dim financialBatchList = CType(sheetDTO, IFinancialBase).BatchList

        If financialBatchList Is Nothing Then
            Return False
        End If

        If financialBatchList.Batches Is Nothing Then
            Return False
        End If

        If financialBatchList.Batches.Count = 0 Then
            Return False
        End If

        Return True
    End Function

#End Region

#Region "Calculate VAT"

    Public Function CalculateVAT() As IMainBusinessObject

        ' Returns Nothing when there is no data or the user declines the overwrite, otherwise the
        ' DTO returned by the API.
        ValidateRanges()

        _vatFound = False
        _calculateVAT = True
        Dim sheetData = CType(LoadSheet(), MainBusinessDTO)
        If DataFoundOnSheet(sheetData) Then
            ' _vatFound was set during LoadSheet; in non-interactive mode existing VAT is
            ' overwritten without asking.
            If _vatFound AndAlso Not NonInteractiveMode Then
                If CustomMessage.ShowMessage("Overwrite VAT entered on the sheet?", "Confirmation...",
                                              MessageBoxIcon.Question, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1) <> DialogResult.Yes Then
                    Return Nothing
                End If
            End If
            ' The sheet data goes through Save marked DontSave and with warnings ignored, and the
            ' returned DTO carries either an error list or the values copied back.
            CType(sheetData, IFinancialBase).DontSave = True
            sheetData.IgnoreAllWarnings = True

            Dim resultDTO = DirectCast(CType(BusinessAPI, IFinanceAPI).Save(sheetData), IFinancialBase)
            Dim errors = CType(resultDTO, MainBusinessDTO).ErrorList
            If errors.Count > 0 Then
                HandleValidationErrors(errors)
            Else
                CopyBackVAT(resultDTO)
            End If

            Return resultDTO
        Else
            HandleAlert("No data found")
        End If
        _calculateVAT = False
        Return Nothing
    End Function

    Protected Sub CopyBackVAT(ByVal resultDTO As IFinancialBase)

        ' Only the first batch of the result is used.
        Dim resultBatch = resultDTO.BatchList.Batches.ElementAtOrDefault(0)


        ' With the indicator range, after a further confirmation the VAT-related ranges are
        ' cleared and the whole result batch is rewritten; without it, only details marked "G" get
        ' their VAT written.
        If (GoodsVATRangeExists()) Then
            If NonInteractiveMode OrElse MsgBox("Confirm VAT Calculation.  Existing data will be replaced", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                SpreadsheetIOAPI.ClearAllRanges(True, True, False)
                SpreadsheetIOAPI.PutDTOToSheet(resultBatch)
            End If
        Else
            REM set indicator to land in the G/V indicator line
            For Each resultLine In resultBatch.Items
                For Each resultDetail In resultLine.Details
                    If resultDetail.GoodsVATIndicator = "G" Then
                        ' The detail's SourceId is passed as the sheet position that
                        ' PopulateDetailVAT writes to.
                        PopulateDetailVAT(resultDetail.SourceId, CType(resultDetail, TDetail))
                    End If
                Next
            Next
        End If

        CheckAllDetailsCanBeDisplayed(resultBatch)
    End Sub

#End Region

    Protected Function GoodsVATRangeExists() As Boolean
        ' Checks whether the sheet maps a range to TDetail.GoodsVATIndicator; download, copy-back
        ' and the display checks all branch on this.
        Return RangeGroupStatus.PropertyExists(Of TDetail)(Function(x) x.GoodsVATIndicator)
    End Function

    REM ---remove context from errorlist
    Protected Sub RemoveContext(ByVal errors As List(Of ErrorMessageDTO))
        ' Contexts are blanked only when the first batch has fewer than two items; with two or
        ' more they are kept.
        If BatchList.Batches.ElementAtOrDefault(0).Items.Count < 2 Then
            For Each err As ErrorMessageDTO In errors
                err.Context = String.Empty
            Next
        End If
    End Sub


    Protected Overrides Property BusinessDTO As IMainBusinessObject
        Get
            Return _businessDTO
        End Get
        Set(value As IMainBusinessObject)
            _businessDTO = value
        End Set
    End Property

    Protected ReadOnly Property BatchList As IFinancialBatchList
        Get
            ' Fails if BusinessDTO is Nothing or its Children is not an IFinancialBatchList.
            Return CType(BusinessDTO.Children, IFinancialBatchList)
        End Get
    End Property

    Public Overrides Function ValidateBatch() As List(Of ErrorMessageDTO)
        _calculateVAT = False
        Return MyBase.ValidateBatch
    End Function


#Region "Load"

    Protected Overrides Function LoadSheet() As IMainBusinessObject
        ShowProgress("Loading data")
        Try
            DefineRanges()
            Dim sheetData As TBase = SpreadsheetIOAPI.LoadSheet(Of TBase)()
            ' Each item gets IgnoreZeroValueLines and each detail gets ForceRoundDecimalPlaces
            ' from the sheet options, and the options are read again for every item and detail.
            If DataFoundOnSheet(sheetData) Then
                For Each finBatchDTO In sheetData.BatchList.Batches
                    OverrideBatchValues(finBatchDTO)
                    For Each finItemDTO In finBatchDTO.Items
                        finItemDTO.IgnoreZeroValueLines = OptionsConfigurationProvider.GetBooleanValue(IgnoreZeroValueOptionKey)
                        For Each finDetailDTO In finItemDTO.Details
                            finDetailDTO.ForceRoundDecimalPlaces = OptionsConfigurationProvider.GetBooleanValue("RoundValidateDecimalPlaces")
                        Next
                    Next
                Next
            End If
            Return sheetData
        Catch ex As Exception
            ' The rethrow keeps the original stack, and Finally hides the progress display on both
            ' success and failure.
            Throw
        Finally
            HideProgress()
        End Try
    End Function

    REM -> root region Override

    Protected Overridable Sub OverrideBatchValues(ByVal finBatchDTO As IFinancialBatch)
        ' Runs the override chain from batch to item to detail, and subclasses can hook in at any
        ' level.
        finBatchDTO.CalculateVAT = _calculateVAT
        For Each finItemDTO In finBatchDTO.Items
            OverrideItemValues(finItemDTO)
        Next
    End Sub

    Protected Overridable Sub OverrideItemValues(ByVal finItemDTO As IFinancialTransItem)
        For Each finDetailDTO In finItemDTO.Details
            OverrideDetailValues(finDetailDTO)
        Next
    End Sub

    Protected Overridable Sub OverrideDetailValues(ByVal finDetailDTO As IFinancialTransDetail)
        With finDetailDTO
            ' A detail counts as existing VAT when it is marked "V" or has any VatAmount, so a
            ' goods line with a VatAmount of 0 still counts because HasValue is true.
            If .GoodsVATIndicator IsNot Nothing AndAlso .GoodsVATIndicator = "V" Then
                _vatFound = True
            ElseIf .VatAmount.HasValue Then
                _vatFound = True
            End If
        End With
    End Sub

#End Region

    Protected Overrides Sub UpdateSheetAfterSave(ByVal batchDTO As IMainBusinessObject)

        ' Writes the batch number that the save assigned against the batch's SourceId.
        Dim batch As TBatch = CType(CType(batchDTO, IFinancialBase).BatchList.Batches.ElementAtOrDefault(0), TBatch)
        Dim iIndex As Integer = 1

        SpreadsheetIOAPI.PutValue(Of TBatch)(batchDTO.SourceId, Function(x) x.BatchNo, batch.BatchNo)
        'Indicators set
        If (Not RangeGroupStatus.PropertyExists(Of TDetail)(Function(x) x.GoodsVATIndicator)) Then
            REM set indicator to land in the G/V indicator line
            CheckAllDetailsCanBeDisplayed(batch)
            For Each resultLine As TItem In batch.Items
                For Each resultDetail In resultLine.Details
                    If resultDetail.GoodsVATIndicator = "G" Then
                        Dim sVATAmount As String = resultDetail.VatAmount.GetValueOrDefault(0D).ToString("N2")

                        SpreadsheetIOAPI.PutValue(Of TDetail)(iIndex, Function(x) x.VATAmount, sVATAmount)
                        iIndex += 1
                    End If
                Next
            Next
        End If
    End Sub

    Protected Overridable Sub PopulateDetailVAT(ByRef lIndex As Integer, ByVal finDetail As TDetail)
        ' Writes the detail's VAT amount unformatted at the given position.
        SpreadsheetIOAPI.PutValue(Of TDetail)(lIndex, Function(x) x.VATAmount, finDetail.VATAmount)
    End Sub

#Region "Key"

    REM -> root region Key

    Private _keyRangeName As String = Nothing

    Public Overrides ReadOnly Property KeyRangeName As String
        Get
            ' Built once from TDetail.LocalValue and cached for later reads.
            If (_keyRangeName Is Nothing) Then
                _keyRangeName = MetaData.Utils.GetFullPropertyName(Of TDetail)(Function(x) x.LocalValue)
            End If
            Return _keyRangeName
        End Get
    End Property

#End Region

    Public Overrides Function ValidateRanges() As IList(Of ErrorMessageDTO)
        ' Ranges are defined first so the base validation checks the current layout.
        DefineRanges()
        Return MyBase.ValidateRanges()
    End Function


    Protected Overridable Sub CheckAllDetailsCanBeDisplayed(ByVal resultDTO As TBatch)
        Dim batch = CType(resultDTO, IFinancialBatch)
        Dim BadDocNoList As New List(Of String)
        ' Flattens every detail of every item, and each distinct reason raises one alert, e.g. ten
        ' details with supplementary VAT codes produce a single alert.
        For Each lineDetailBad In From lineItemBad In batch.Items
                                  From lineDetailBad1 In lineItemBad.Details
                                  Select lineDetailBad1
            Dim sReason As String = ""
            Dim bDisplayOK As Boolean = CheckDetailCanBeDisplayed(lineDetailBad, sReason)
            If (Not bDisplayOK) AndAlso Not BadDocNoList.Contains(sReason) Then
                HandleAlert(sReason)
                BadDocNoList.Add(sReason)
            End If
        Next

    End Sub

    Protected Overridable Function CheckDetailCanBeDisplayed(ByVal financialTransDetail As IFinancialTransDetail, ByRef reason As String) As Boolean
        With financialTransDetail
            If Not String.IsNullOrWhiteSpace(.SupplementaryVATCode) AndAlso
               Not GoodsVATRangeExists() Then
                reason = "Supplementary VAT codes cannot be represented on a sheet that doesn't have the G/V indicator range"
                Return False
            End If

            ' A missing value becomes 0 here, so only a nonzero non-recoverable VAT amount
            ' requires its range.
            If (.CurrNonRecoverableVat.GetValueOrDefault(False) <> 0) AndAlso
                Not RangeGroupStatus.PropertyExists(Of TDetail)(Function(x) x.CurrNonRecoverableVAT) Then
                reason = "Non-recoverable VAT found but non-recoverable VAT range is missing"
                Return False
            End If
        End With

        Return True
    End Function

    Public Overrides Function GetOptions() As List(Of ApplicationElement)
        MyBase.GetOptions()
        Dim options = MyBase.GetOptions()

        ' Both options are sheet-scoped booleans, and their keys are the ones LoadSheet reads.
        options.Add(New ApplicationElement With {.Description = "Round value decimal places", .Key = "RoundValidateDecimalPlaces", .ValueType = Types.Configuration.OptionValueType.Boolean, .Scope = Types.Configuration.OptionScopeEnum.Sheet})
        options.Add(New ApplicationElement With {.Description = "Ignore zero value lines", .Key = IgnoreZeroValueOptionKey, .ValueType = Types.Configuration.OptionValueType.Boolean, .Scope = Types.Configuration.OptionScopeEnum.Sheet})
        Return options
    End Function
End Class
