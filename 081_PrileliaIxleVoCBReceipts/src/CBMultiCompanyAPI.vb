' Saves one cash-book sheet whose receipt and payment batches may belong to several companies, all
' under a single shared multi-company reference. Save splits the sheet's children into batches and
' validates them with the cash-book validators and the reference validator. It then runs
' SaveBatchList inside a transaction template. SaveBatchList switches the database connection to
' each batch's company before saving it, so the connection changes batch by batch. After every
' batch is saved, one multi-company header and per-item audit lines are written under the shared
' reference, and DownloadMultiCompanyBatches rebuilds such a sheet by fetching each referenced
' batch from its own company.
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Exceptions
Imports Prilelia.API.Framework.Licence
Imports Prilelia.API.Framework.Validation
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CB
Imports Prilelia.IxleVo.Finance.Types.CB.DTO
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Spring.Core
Imports Spring.Data.Common
Imports Spring.Transaction
Imports Spring.Transaction.Support
Imports Spring.Util
Imports Spring.Validation
Imports System.Linq


Public Class CBMultiCompanyAPI
  Inherits CBPaymentsAPI
  Implements ICashBookAPI

#Region " Properties "
  Public Property CBReceiptsAPI As ICBReceiptsAPI
  Public Property CBPaymentsAPI As ICBReceiptsAPI
  Public Property SplitBatchesByType As ISplitBatchesByType
  Public Property CBReceiptsNextNumber As INextBatchNumber
  Public Property CBPaymentsNextNumber As INextBatchNumber
  Public Property MultiCompanyReferenceNextNumber As IMultiCompanyReferenceNextNumber
  Public Property MultiCompanyAPIAudit As IMultiCompanyAPIAudit
  Public Property BaseValidator As Prilelia.API.Common.Validation.IDTOValidator
  Public Property MultiCompanyTransactionManager As IPlatformTransactionManager
  Public Property MultiCompanyAnalysisDAO As IMultiCompanyAnalysisDAO
  Public Property TransactionManagerFinder As ITransactionManagerFinder

  ''' <summary>
  ''' Event name passed to APIAudit.WriteAuditHeader for every item line written by
  ''' InternalUpdateAuditTrail.
  ''' </summary>
  Protected Overrides ReadOnly Property AuditItemSaveEvent As String
    Get
      Return "Save"
    End Get
  End Property
#End Region

#Region " Licence "
  Protected Overrides Function LicenceServiceFactory() As LicenceService
    Return New CBMultiCompanyLicence
  End Function
#End Region

#Region " Save "

  ''' <summary>
  ''' When both validations pass, the batches are saved and the same DTO is returned with ErrorList
  ''' filled. When either validation fails, nothing is saved and the DTO comes back through the
  ''' final Return. Any exception is logged and rethrown unchanged.
  ''' </summary>
  Public Overrides Function Save(ByVal batchDTO As MainBusinessDTO) As MainBusinessDTO

    Dim financialBase As IFinancialBase = TryCast(batchDTO, IFinancialBase)
    If financialBase Is Nothing Then
      Throw New MethodInvocationException("Invalid parameter used in Validate method.  Parameter must be IFinanceBase type")
    End If

    Try
      BatchSplitter.Split(Of FinancialBatchDTO)(batchDTO, batchDTO.Children)
      If InternalValidate(financialBase.BatchList, False) AndAlso ValidateMultiCompanyReference(financialBase) Then

        ' Group batches by company so if > 1 company we need to use DTC
        Dim batches = CType(financialBase, CBReceiptsBaseDTO).BatchList
        Dim companies = (From x As CBBatchDTO In batches Select x.Company).ToList

        ' Save the batches, setting up DTC if necessary (More than 1 batch)
        ' Use TransactionTemplate to enable use of different transaction manager (Defined in XML)
        AssertUtils.ArgumentNotNull(MultiCompanyTransactionManager, "MultiCompanyTransactionManager")
        Dim template As TransactionTemplate
        ' The list holds one company per batch, not distinct companies, so the multi-company
        ' manager is chosen whenever there are two or more batches. For example, companies A, A, B
        ' give a count of 3, while a single batch uses the ordinary TransactionManager.
        If (companies IsNot Nothing) AndAlso (companies.Count > 1) Then
          template = New TransactionTemplate(MultiCompanyTransactionManager)
        Else
          template = New TransactionTemplate(TransactionManager)
          Logger.Debug("No DTC require")
        End If

        ' SaveBatchList runs inside the template, so an exception from any batch rolls back the
        ' work done under this transaction.
        template.Execute(Function() SaveBatchList(batchDTO.Children))

        batchDTO.ErrorList = ErrorList
        Return financialBase
      End If
    Catch ex As Exception
      Logger.Error("Save error", ex)
      Throw
    End Try

    Return batchDTO
  End Function
#End Region

#Region " Validate "

  Public Overrides Function Validate(ByVal batchDTO As MainBusinessDTO) As IList(Of ErrorMessageDTO)

    ' Receipts and payments are told apart first, so each item meets its customer or supplier check.
    SplitBatchesByType.Split(CType(batchDTO, IFinancialBase).BatchList)
    ' Returns as soon as the base validation reports any error, so the reference check only runs
    ' on an otherwise valid sheet.
    If MyBase.Validate(batchDTO).Count > 0 Then
      Return batchDTO.ErrorList
    End If

    ' M'Base Validation
    ValidateMultiCompanyReference(batchDTO)

    ' Return list on completion
    Return batchDTO.ErrorList
  End Function

#End Region

#Region " Private Functions"

  Private Function ValidateMultiCompanyReference(ByVal baseDTO As CBReceiptsBaseDTO) As Boolean
    Return BaseValidator.Validate(baseDTO)
  End Function

  ''' <summary>
  ''' validationMode is handed to CashBookValidatorsList before validating, and Save passes False.
  ''' The list must be a CBReceiptBatchList, whose Parent supplies the sheet DTO that collects the
  ''' messages.
  ''' </summary>
  Protected Function InternalValidate(ByVal financialBatchList As IFinancialBatchList, ByVal validationMode As Boolean) As Boolean

    ' A failed licence check throws before any error state is reset or any batch is touched.
    If Not (CheckLicence()) Then
      Throw New PrileliaLicenceException(_licenceDataDTO.LastError)
    End If

    ' Reset error array
    ResetValidationErrors()

    ' Split batches into receipts and puchases.. CBreceipts contains both receipts and payments
    SplitBatchesByType.Split(financialBatchList)

    ' Validate the batches with the cash book's validators; their messages land on the sheet's DTO.
    Dim parentDTO As CBReceiptsBaseDTO = CType(CType(financialBatchList, CBReceiptBatchList).Parent, CBReceiptsBaseDTO)
    CashBookValidatorsList.ValidationMode = validationMode
    Dim valid As Boolean = CashBookValidatorsList.Validate(parentDTO)
    MapMessagesInList(parentDTO.ErrorList)
    Return valid

  End Function

  Protected Overrides Function SaveBatchList(ByVal batchList As IEnumerable(Of FinancialBatchDTO)) As Boolean

    ' process all real batches 
    Dim totalReceiptsAmount As Double = 0.0
    Dim totalPaymentsAmount As Double = 0.0

    Dim parentDTO As CBReceiptsBaseDTO = CType(CType(batchList, CBReceiptBatchList).Parent, CBReceiptsBaseDTO)

    ' A sheet without a reference gets a new one here, before any batch is saved, so every batch's
    ' analysis code and audit lines share it.
    If String.IsNullOrWhiteSpace(parentDTO.Reference) Then
      parentDTO.Reference = MultiCompanyReferenceNextNumber.GetNextNumber()
      MultiCompanyAPIAudit.UpdateReferenceNumber(parentDTO.Reference)
    End If

    ' Each pass points the connection at the batch's company and swaps the next-number provider
    ' before SaveBatch, so the batch number comes from that ledger's sequence. CB-ledger batches
    ' are numbered as payments, and all other batches as receipts.
    For Each batch As IFinancialBatch In batchList
      ' change the database
      ChangeConnectionProvider.ChangeCompany(CType(batch, FinancialBatchDTO).Company)

      ' Set next number provider
      If batch.ModuleLedger = ModuleLedgerEnum.CB Then
        NextNumberProvider = CBPaymentsNextNumber
      Else
        NextNumberProvider = CBReceiptsNextNumber
      End If

      ' save the batch 
      SaveBatch(batch)

      ' These totals feed the header audit: receipts of 50 and 30 plus a payment of 20 give a
      ' receipts total of 80 and a payments total of 20.
      If batch.ModuleLedger = ModuleLedgerEnum.CB Then
        totalPaymentsAmount += batch.ItemsTotal
      Else
        totalReceiptsAmount += batch.ItemsTotal
      End If

      ' Update analysis code
      MultiCompanyAnalysisDAO.UpdateAnalysisCode(parentDTO.Reference, batch.BatchNo)

    Next

    ' Written after the loop because it needs both totals; a sheet without a date is stamped with
    ' the current time.
    MultiCompanyAPIAudit.WriteAuditMultiCompanyHeader(parentDTO.Reference, If(Not parentDTO.Date.HasValue, Now, parentDTO.Date.Value), parentDTO.Description, totalReceiptsAmount, totalPaymentsAmount)

    ' Per-item audit follows the header, and InternalUpdateAuditTrail switches back to each
    ' batch's company before writing.
    For Each batch As IFinancialBatch In batchList
      InternalUpdateAuditTrail(batch, parentDTO.Reference)
    Next

    Return True

  End Function

  ''' <summary>
  ''' Overridden to do nothing, because item audit lines come from InternalUpdateAuditTrail, which
  ''' adds the shared reference.
  ''' </summary>
  Protected Overrides Sub UpdateAuditTrail(ByRef batchDTO As FinancialBatchDTO)
    ' Empty the base method .. as this is done differently in this class.
  End Sub

  Private Sub InternalUpdateAuditTrail(ByVal batchDTO As FinancialBatchDTO, ByVal reference As String)
    For Each item As IFinancialTransItem In batchDTO.Items
      If Not APIAudit Is Nothing Then
        ChangeConnectionProvider.ChangeCompany(batchDTO.Company)
        ' The logged amount is the item's currency total plus VAT, so 100 and 20 give 120. When
        ' APIAudit is not set, the loop writes nothing.
        APIAudit.WriteAuditHeader(AuditItemSaveEvent, item.Account, item.ItemNo, batchDTO.BatchNo, reference, item.CurrencyItemTotal + item.VATTotal)
      End If
    Next
  End Sub

  ''' <summary>
  '''  Fetches multicompany references when feature is akctivated and reference exists 
  ''' </summary>
  ''' <returns>List of records with reference details</returns>
  Public Function GetMultiCompanyReferences() As List(Of MultiCompanyReferenceDTO) Implements ICashBookAPI.GetMultiCompanyReferences

    Return MultiCompanyAPIAudit.GetTransactions().ToList()

  End Function

  ''' <summary>
  ''' Copies reference, description and date from the stored multi-company record, then fetches each
  ''' listed batch from its own company's database.
  ''' </summary>
  Public Function DownloadMultiCompanyBatches(ByVal referenceId As String) As CBReceiptsBaseDTO Implements ICashBookAPI.DownloadMultiCompanyBatches

    Dim mcDetails = MultiCompanyAPIAudit.GetMultiCompanyTransactionDetails(referenceId)
    Dim cbDTO = New CBReceiptsBaseDTO()
    Dim refnumbers = New List(Of String)

    cbDTO.Reference = mcDetails.ReferenceID
    cbDTO.Description = mcDetails.Description
    cbDTO.Date = mcDetails.Date

    If mcDetails.Details.Count > 0 Then

      For Each detail In mcDetails.Details
        ' The key is the reference number plus the company, so details (R1,A), (R1,A), (R1,B)
        ' yield two batches. A key is recorded only once its batch was found, so a missing batch
        ' is looked up again on a repeated detail.
        If refnumbers.Contains(detail.ReferenceNo3 & detail.Company) Then
          Continue For
        End If
        ChangeConnectionProvider.ChangeCompany(detail.Company)
        Dim multiCompanyDTO = GetDataforDownload(detail.ReferenceNo3)

        If multiCompanyDTO IsNot Nothing Then
          ' The fetched batch and each of its items are stamped with the company they came from,
          ' which SaveBatchList later uses to pick the connection.
          multiCompanyDTO.Company = detail.Company

          For Each cbItem As CBItemDTO In CType(multiCompanyDTO, CBBatchDTO).CBItemDTOList
            cbItem.Company = detail.Company
          Next

          cbDTO.BatchList.Add(CType(multiCompanyDTO, CBBatchDTO))
          refnumbers.Add(detail.ReferenceNo3 & detail.Company)
        End If
      Next
    End If

    Return cbDTO
  End Function

#End Region

End Class
