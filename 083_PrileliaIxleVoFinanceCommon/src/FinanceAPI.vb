Imports Prilelia.API.Framework.Validation
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Core
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Common.Data.CE
Imports Prilelia.IxleVo.Finance.Common.Data.PR
Imports Prilelia.IxleVo.Finance.Common.Data.SL
Imports Prilelia.IxleVo.Finance.Common.Data.JC
Imports Spring.Validation
Imports Prilelia.IxleVo.Common.Types.Data
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common.Types.Interfaces

''' <summary>
''' Base for finance batch APIs. Derived classes supply AuditItemSaveEvent and may override
''' validation and saving steps.
''' </summary>
Public MustInherit Class FinanceAPI
    Inherits SEBusinessAPI
    Implements Types.IFinanceAPI

    ''' <summary>
    ''' These members must be set before use. Only SystemValidator, PostDetailsValidator,
    ''' DownloadedPostDetails and APIAudit are checked for Nothing.
    ''' </summary>
    Public Property AccountDefaultGroup As PrileliaValidatorGroup
    Public Property BatchValidator As PrileliaValidatorGroup
    Public Property ItemValidator As PrileliaValidatorGroup
    Public Property DetailValidator As PrileliaValidatorGroup
    Public Property PostDetailsValidator As PrileliaValidatorGroup
    Public Property PostItemsValidator As PrileliaValidatorGroup
    Public Property SystemValidator As PrileliaValidatorGroup
    Public Property TransactionManager As Spring.Transaction.IPlatformTransactionManager
    Public Property NextNumberProvider As INextBatchNumber
    Public Property NominalCodeDAO As INominalCodeDAO
    Public Property VATCodeDAO As IVATCodeDAO
    Public Property FinanceBatchDAO As IFinanceBatchDAO
    Public Property PRProjectDAO As IPRProjectDAO
    Public Property PRExpRevDAO As IPRExpRevDAO
    Public Property NLShortCodeDAO As INLShortCodeDAO
    Public Property CERegsdDAO As ICERegsdDAO
    Public Property CustomerDAO As ICustomerDAO
    Public Property APIAudit As Prilelia.API.Types.Interfaces.IAPIAudit
    Public Property JobCostingDAO As IJobCostingDAO
    Public Property BatchSplitter As IBatchSplitter
    Public Property ChangeConnectionProvider As Prilelia.API.Types.Interfaces.IChangeConnectionProvider

    Public Property DownloadedItemValidator As PrileliaValidatorGroup
    Public Property DownloadedDetailValidator As PrileliaValidatorGroup
    Public Property DownloadedPostDetails As PrileliaValidatorGroup
    Public Property DownloadedPostItems As PrileliaValidatorGroup


#Region "Save/Validate API"

    ''' <summary>
    ''' Saving batches
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function Save(batchDTO As MainBusinessDTO) As MainBusinessDTO
        Dim batch As IFinancialBase = TryCast(batchDTO, IFinancialBase)

        If batch Is Nothing Then
            Throw New Spring.Core.MethodInvocationException("Invalid parameter used in Validate method.  Parameter must be IFinanceBase type")
        End If

        Try
            ' first split batches
            BatchSplitter.Split(Of FinancialBatchDTO)(batchDTO, batchDTO.Children)

            ' With validationMode False, validation stops at the first failing batch, item or
            ' detail.
            If InternalValidate(batch, False) Then

                ' DontSave returns after a successful validation without opening a transaction
                ' or saving anything.
                If batch.DontSave Then
                    batchDTO.ErrorList = ErrorList
                    Return batch
                End If

                Spring.Util.AssertUtils.ArgumentNotNull(TransactionManager, "TransactionManager")
                Dim txTemplate As New Spring.Transaction.Support.TransactionTemplate(TransactionManager)

                ' All batches are saved in one transaction. A failure in any batch, including
                ' a rejected existing batch number, rolls back the batches saved before it.
                txTemplate.Execute(Function() SaveBatchList(batchDTO.Children))

                batchDTO.ErrorList = ErrorList
                Return batch
            End If

        Catch ex As Exception
            Throw
        End Try

        ' Reached only when validation failed. The caller gets the error list, and nothing is
        ' saved.
        batchDTO.ErrorList = ErrorList
        Return batchDTO
    End Function


    ''' <summary>
    ''' validate all batches - check existence/validate the batch & all the children
    ''' </summary>
    ''' <param name="batchDTO"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Validate(batchDTO As MainBusinessDTO) As IList(Of ErrorMessageDTO)
        Dim batch As IFinancialBase = TryCast(batchDTO, IFinancialBase)

        If batch Is Nothing Then
            Throw New Spring.Core.MethodInvocationException("Invalid parameter used in Validate method.  Parameter must be IFinanceBase type")
        End If

        ' first split batches
        BatchSplitter.Split(Of FinancialBatchDTO)(batchDTO, batchDTO.Children)

        ' validationMode True keeps validating after failures, so the list holds every error
        ' and not just the first.
        InternalValidate(batch, True)

        Return ErrorList
    End Function


    ''' <summary>
    ''' Checks if licence allows future dates.
    ''' Prerequisite for batch.Save and batch.Validate.
    ''' </summary>
    ''' <param name="batch"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function InternalValidate(batch As IFinancialBase, validationMode As Boolean) As Boolean
        ' The licence check runs before the error list is reset, so it is not reported through
        ' ValidationErrors.
        CheckValidLicence(batch, 5, 5, 5)
        Return InternalValidate(batch.BatchList, validationMode)
    End Function


    ''' <summary>
    ''' Validates the financial items.
    ''' Prerequisite for Save.
    ''' </summary>
    ''' <param name="financialBatchList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function InternalValidate(financialBatchList As IFinancialBatchList, validationMode As Boolean) As Boolean
        ' Errors from an earlier call are cleared here, so each Save or Validate reports only
        ' its own errors.
        ResetValidationErrors()
        Return ValidateBatchList(financialBatchList, validationMode)
    End Function


    ''' <summary>
    ''' saving list of batches - calling Save batch passing each one in turn.
    ''' </summary>
    ''' <param name="batchList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function SaveBatchList(batchList As IEnumerable(Of FinancialBatchDTO)) As Boolean
        For Each batchDTO As IFinancialBatch In batchList
            ' Validation left the connection on the last batch's company, so it must be
            ' switched again for each batch before it is saved.
            ChangeConnectionProvider.ChangeCompany(CType(batchDTO, CompanyBusinessDTO).Company)
            SaveBatch(batchDTO)
        Next
        Return True
    End Function


    ''' <summary>
    ''' This method saves the bacth - calling the FinanceBatchDAO.SaveBatch.
    ''' It handles RecordExistsAction - deleting existing batches and setting batch numbers.
    ''' Finally it updates the corresponding AuditTrail records
    ''' </summary>
    ''' <param name="batchDTO"></param>
    ''' <remarks></remarks>
    Protected Sub SaveBatch(ByRef batchDTO As FinancialBatchDTO)
        DebugLog("Saving batch")

        If Not String.IsNullOrWhiteSpace(batchDTO.BatchNo) Then

            ' Batch number is specified in DTO (note we no longer pass batch number to saveBatch as aprameter)
            If FinanceBatchDAO.Exist(batchDTO.BatchNo) Then
                batchDTO.IsExist = True

                ' If is to be overwritten, delete the unposted batch
                Select Case batchDTO.RecordExistsAction
                    ' Reject throws out of the transaction, so no batch in the list is kept.
                    Case RecordExistsAction.Reject
                        ' If existing posted, we cannot save the batch, throw an error
                        Throw New BatchExistException("Batch " & batchDTO.BatchNo & " exists")

                    ' Any action other than Reject or Overwrite does no delete and does not
                    ' throw, and it goes on to save.
                    Case RecordExistsAction.Overwrite
                        ' Delete unposted batch
                        FinanceBatchDAO.DeleteBatch(batchDTO.BatchNo)
                End Select
            End If
        Else
            ' The new number is written back to the DTO, so the caller can see which batch
            ' number was used.
            batchDTO.BatchNo = NextNumberProvider.GetNextNumber()
        End If

        FinanceBatchDAO.SaveBatch(batchDTO)

        UpdateAuditTrail(batchDTO)

        batchDTO.IsSaved = True
        batchDTO.IsExist = False
        ' Reset to Reject so that a later save of the same DTO, now holding a saved number,
        ' throws and does not overwrite.
        batchDTO.RecordExistsAction = RecordExistsAction.Reject
    End Sub


    ''' <summary>
    ''' Deletes all audit transactions corresponding to items to be saved for a batch and write entries in audit table.
    ''' This is as per the original classic-vb App.
    ''' </summary>
    ''' <param name="batchDTO">The batch to save</param>
    ''' <remarks></remarks>
    Protected Overridable Sub UpdateAuditTrail(ByRef batchDTO As FinancialBatchDTO)
        ' One audit header is written per item. The amount includes VAT; for example, a
        ' currency total of 100 and VAT of 20 logs 120. Nothing is written when APIAudit is
        ' Nothing.
        For Each item In batchDTO.Items
            If APIAudit IsNot Nothing Then
                APIAudit.WriteAuditHeader(AuditItemSaveEvent, item.Account, item.ItemNo, item.CurrencyItemTotal + item.VATTotal)
            End If
        Next
    End Sub

    Protected MustOverride ReadOnly Property AuditItemSaveEvent As String

    ''' <summary>
    ''' Validates batches, items, details
    ''' </summary>
    ''' <param name="financialBatchList"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' The use of the result of this method is different in the derived classes depending on if its the
    ''' Validate or Save method that is called.
    ''' </remarks>
    Protected Function ValidateBatchList(financialBatchList As IFinancialBatchList, validationMode As Boolean) As Boolean
        Dim valid = True

        If SystemValidator IsNot Nothing Then
            ' A system-level failure returns False at once, even in validation mode, and no
            ' batch is validated.
            If Not SystemValidator.Validate(financialBatchList, ValidationErrors) Then
                Return False
            End If
        End If

        For Each batch As IFinancialBatch In financialBatchList.Batches
            ' The batch's company is selected before its validators run.
            ChangeConnectionProvider.ChangeCompany(CType(batch, CompanyBusinessDTO).Company)

            BatchValidator.GroupMessageID = "BatchDetails"
            ' The number is often blank here because one is assigned only at save. A
            ' placeholder keeps the message readable.
            BatchValidator.GroupBaseParameters = {If(String.IsNullOrWhiteSpace(batch.BatchNo), "(None given)", batch.BatchNo)}
            If Not BatchValidator.Validate(batch, ValidationErrors) Then
                If Not validationMode Then
                    Return False
                End If

                valid = False
            End If

            ' set the item's batch reference to the batch (ie. the parent)
            For Each item In batch.Items
                ' Items get their parent before validation, so item and detail validators can
                ' reach the batch.
                item.Batch = batch
            Next

            If Not ValidateItems(batch.Items, validationMode) Then
                If Not validationMode Then
                    Return False
                End If

                valid = False
            End If

            ' valid is shared across batches. Once any earlier batch or item fails, post-item
            ' checks are skipped for every later batch.
            If valid AndAlso Not PostItemsValidator.Validate(batch, ValidationErrors) Then
                If Not validationMode Then
                    Return False
                End If
                valid = False
            End If

        Next
        Return valid
    End Function


    ''' <summary>
    ''' validates FinancialTransItems
    ''' </summary>
    ''' <param name="financialItems"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function ValidateItems(financialItems As IEnumerable(Of IFinancialTransItem), validationMode As Boolean)
        Dim valid = True

        For Each financialItem In financialItems
            ItemValidator.GroupMessageID = "ItemDetails"
            ItemValidator.GroupBaseParameters = {financialItem.Account, financialItem.ItemNo}

            If Not ItemValidator.Validate(financialItem, ValidationErrors) Then
                If Not validationMode Then
                    Return False
                End If
                valid = False
            End If

            ' Details are still validated when the item failed, so validation mode reports
            ' both item and detail errors.
            If Not ValidateDetails(financialItem, validationMode) Then
                If Not validationMode Then
                    Return False
                End If
                valid = False
            End If

            ' As with batches, post-detail checks stop for all later items once any item has
            ' failed.
            If valid AndAlso PostDetailsValidator IsNot Nothing AndAlso Not PostDetailsValidator.Validate(financialItem, ValidationErrors) Then
                If Not validationMode Then
                    Return False
                End If
                valid = False
            End If
        Next
        Return valid
    End Function


    ''' <summary>
    ''' Validates FinancialTransDetails
    ''' </summary>
    ''' <param name="transItem"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function ValidateDetails(transItem As IFinancialTransItem, validationMode As Boolean)
        Dim valid = True

        ' The message parameters identify the parent item, so they are set once for all of its
        ' details.
        DetailValidator.GroupMessageID = "ItemDetails"
        DetailValidator.GroupBaseParameters = {transItem.Account, transItem.ItemNo}
        For Each detail In transItem.Details
            ' The detail is linked to its item before validation, so detail rules can read
            ' item values.
            detail.ItemDTO = transItem

            If Not DetailValidator.Validate(detail, ValidationErrors) Then
                If Not validationMode Then
                    Return False
                End If
                valid = False
            End If
        Next
        Return valid
    End Function
#End Region

#Region "Read/Download"

    ''' <summary>
    ''' Gets DTO to download into the form
    ''' </summary>
    ''' <param name="batch"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDataforDownload(batch As String) As FinancialBatchDTO Implements Types.IFinanceAPI.GetDataforDownload
        Return GetDataforDownload(batch, False)
    End Function


    Public Function GetDataforDownloadWithAllocate(batch As String) As FinancialBatchDTO Implements Types.IFinanceAPI.GetDataforDownloadWithAllocate
        Return GetDataforDownload(batch, True)
    End Function


    Private Function GetDataforDownload(batch As String, allocateVAT As Boolean) As FinancialBatchDTO
        Dim batchDTO = FinanceBatchDAO.GetBatch(batch)

        ' Nothing means no batch was found under that number.
        If batchDTO Is Nothing Then
            Return Nothing
        End If

        batchDTO.CalculateVAT = allocateVAT

        ' The batch is always returned, even when it fails validation. Any errors are left in
        ' ValidationErrors for the caller.
        ValidateDownloadedBatch(batchDTO, True)

        Return batchDTO
    End Function


    Protected Overridable Function ValidateDownloadedBatch(financialBatch As IFinancialBatch, validationMode As Boolean) As Boolean
        Dim valid = True

        If SystemValidator IsNot Nothing AndAlso Not SystemValidator.Validate(financialBatch, ValidationErrors) Then
            Return False
        End If

        ' Every item is linked to the batch and set to the Value VAT method before any item is
        ' validated. This way validators that look across the batch see fully prepared items.
        For Each item In financialBatch.Items
            item.Batch = financialBatch
            item.VATMethod = FinancialTransVATMethodEnum.Value
        Next

        For Each item In financialBatch.Items
            DownloadedItemValidator.GroupMessageID = "ItemDetails"
            DownloadedItemValidator.GroupBaseParameters = {item.Account, item.ItemNo}
            If Not DownloadedItemValidator.Validate(item, ValidationErrors) Then
                If Not validationMode Then
                    Return False
                End If
                valid = False
            Else

                ' Post-detail checks run only for items that passed item validation, and only
                ' while no earlier item has failed.
                If valid AndAlso DownloadedPostDetails IsNot Nothing AndAlso Not DownloadedPostDetails.Validate(item, ValidationErrors) Then
                    If Not validationMode Then
                        Return False
                    End If
                    valid = False
                End If

            End If
        Next

        ' The batch-level check runs only when every item passed.
        If valid AndAlso Not DownloadedPostItems.Validate(financialBatch, ValidationErrors) Then
            If Not validationMode Then
                Return False
            End If
            valid = False
        End If
        Return valid
    End Function


    ''' <summary>
    ''' Gets list of DTOs to display in selection window
    ''' </summary>
    ''' <param name="batchType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetBatches(batchType As String) As List(Of FinancialBatchDTO) Implements Types.IFinanceAPI.GetBatches
        Return FinanceBatchDAO.GetBatchesForType(batchType)
    End Function

#End Region

End Class
