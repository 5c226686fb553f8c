' Validates and saves sales ledger invoices on top of InvoiceBaseAPI. Validate and Save both go
' through InternalValidate, which checks the licence, resets errors, sets the shared validator
' list's mode and runs it on the DTO. Save splits the children into batches first, then either
' stops after validation when DontSave is set or saves the batch list inside one Spring
' transaction. ValidateDownloadedBatch prepares and checks a downloaded batch item by item, then
' allocates VAT to the whole batch.
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Licence
Imports Prilelia.API.Types
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.DTO.Base
Imports Prilelia.API.Common
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.SL
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.SLInvoice2.Validation
Imports Prilelia.IxleVo.Finance.Types.SL.DTO
Imports Spring.Transaction.Support

Public Class SLInvoiceAPI
    Inherits InvoiceBaseAPI
    Implements ISLInvoiceAPI

    Public Property SLInvoiceValidatorsList() As SLInvoiceValidatorsList
    Public Property SetDownloadedBaseCurrConvNew As IDTOValidator
    Public Property AllocateVATToDownloadedBatchNew As IDTOValidator


    ''' <summary>
    ''' Chooses which licence's product codes are checked, depending on IsExcelerator.
    ''' </summary>
    Protected Overrides Function LicenceServiceFactory() As LicenceService
        If IsExcelerator Then
            Return New SLInvoiceExLicence()
        Else
            Return New SLInvoiceLicence
        End If
    End Function

    ''' <summary>
    ''' Validation only; the Boolean outcome is dropped and the caller reads the DTO's ErrorList
    ''' instead.
    ''' </summary>
    Public Overrides Function Validate(ByVal batchDTO As MainBusinessDTO) As IList(Of ErrorMessageDTO)
        InternalValidate(CType(batchDTO, SLInvoiceBaseDTO), True)
        Return batchDTO.ErrorList
    End Function
    Protected Function InternalValidate(ByVal slInvoiceBaseDTO As SLInvoiceBaseDTO, ByVal validateOnly As Boolean) As Boolean
        ' The licence is checked first, as FinanceAPI checks it; an unlicensed call throws.
        CheckValidLicence(slInvoiceBaseDTO, 5, 5, 5)
        ResetValidationErrors()
        ' ValidationMode belongs to the shared validator list, so it must be set on every call
        ' before Validate runs.
        SLInvoiceValidatorsList.ValidationMode = validateOnly
        Dim ret As Boolean = SLInvoiceValidatorsList.Validate(slInvoiceBaseDTO)
        MapMessagesInList(slInvoiceBaseDTO.ErrorList)
        Return ret
    End Function

    Protected Overrides ReadOnly Property AuditItemSaveEvent() As String
        Get
            Return "SL Invoice Created"
        End Get
    End Property


    Public Overrides Function Save(ByVal batchDTO As MainBusinessDTO) As MainBusinessDTO
        ' The DTO must be IFinancialBase and is later cast to SLInvoiceBaseDTO, so any other type
        ' throws.
        Dim financialBase As IFinancialBase = TryCast(batchDTO, IFinancialBase)
        If financialBase Is Nothing Then
            Throw New Spring.Core.MethodInvocationException("Invalid parameter used in Validate method.  Parameter must be IFinanceBase type")
        End If

        Try
            ' Children are split into FinancialBatchDTO batches before validation, so the
            ' validators and SaveBatchList both see the split batches.
            Me.BatchSplitter.Split(Of FinancialBatchDTO)(batchDTO, batchDTO.Children)
            If InternalValidate(CType(financialBase, SLInvoiceBaseDTO), False) Then
                ' DontSave returns after a passing validation without saving; a failing validation
                ' skips both branches and returns batchDTO unsaved.
                If financialBase.DontSave Then
                    batchDTO.ErrorList = Me.ErrorList
                    Return CType(financialBase, MainBusinessDTO)
                Else
                    Spring.Util.AssertUtils.ArgumentNotNull(Me.TransactionManager, "TransactionManager")
                    Dim txTemplate As New TransactionTemplate(TransactionManager)
                    ' SaveBatchList runs inside the template, so an exception from it rolls the
                    ' whole batch list back and propagates out of Save.
                    txTemplate.Execute(Function() SaveBatchList(batchDTO.Children))
                    batchDTO.ErrorList = Me.ErrorList
                    Return CType(financialBase, MainBusinessDTO)
                End If
            End If
        Catch
            Throw
        End Try
        Return batchDTO
    End Function


    Public Sub New()


    End Sub

    Protected Overrides Function ValidateDownloadedBatch(ByVal financialBatch As IFinancialBatch, ByVal validationMode As Boolean) As Boolean
        Dim result As Boolean = True

        ' Every item is linked to its batch and set to exclusive VAT before any check runs.
        For Each item As IFinancialTransItem In financialBatch.Items
            item.Batch = financialBatch
            item.VATMethod = FinancialTransVATMethodEnum.Exclusive
        Next

        ' With validationMode False the first failure returns False; when True, every item still
        ' gets the currency check but post details only while no earlier item failed, so with
        ' three items where item 2 fails currency, item 3 gets only the currency check.
        For Each item As IFinancialTransItem In financialBatch.Items
            If Not Me.SetDownloadedBaseCurrConvNew.Validate(item) Then
                If Not validationMode Then
                    Return False
                Else
                    result = False
                End If

            ElseIf result Then
                If DownloadedPostDetails IsNot Nothing AndAlso Not DownloadedPostDetails.Validate(item, ValidationErrors) Then
                    If Not validationMode Then
                        Return False
                    Else
                        result = False
                    End If
                End If
            End If
        Next

        ' VAT is allocated only when every item passed.
        If result Then
            If Not Me.AllocateVATToDownloadedBatchNew.Validate(financialBatch) Then
                If Not validationMode Then
                    Return False
                Else
                    result = False
                End If
            End If
        End If

        Return result
    End Function

End Class
