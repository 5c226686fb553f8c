' Validates invoice batches and saves them, on top of InvoiceBaseAPI. Save splits the incoming DTO
' into financial batches and runs the injected validator list with ValidationMode set to False.
' Unless DontSave is set, it then saves every batch inside one Spring transaction. While saving,
' items with no reference get one from the injected number generators. Validate runs the same
' checks with ValidationMode set to True and returns the DTO's error list. The generators and the
' validator list must be injected before either method is called.
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.ServiceIO
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Common.Validation
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.Financial


Public Class PLInvoiceAPI
    Inherits Prilelia.IxleVo.Finance.Common.InvoiceBaseAPI
    Implements Prilelia.IxleVo.Finance.Types.PL.IPLInvoiceAPI

    ''' <summary>
    ''' SaveBatchList picks one of the first two generators by the sign of the item total. The third
    ''' fills ShortItemNumber on generated invoices.
    ''' </summary>
    Public Property InvoiceOurReferenceNextNumber As INextBatchNumber Implements PL.IPLInvoiceAPI.InvoiceOurReferenceNextNumber
    Public Property CreditNoteOurReferenceNextNumber As INextBatchNumber Implements PL.IPLInvoiceAPI.CreditNoteOurReferenceNextNumber
    Public Property InvoiceNextNumber As INextBatchNumber Implements PL.IPLInvoiceAPI.InvoiceNextNumber

    Public Property PLInvoiceValidatorsList As Validation.PLInvoiceValidatorsList Implements PL.IPLInvoiceAPI.PLInvoiceValidatorsList

    ''' <summary>
    ''' The IsExcelerator flag decides which licence service, with its own product codes, is
    ''' checked.
    ''' </summary>
    Protected Overrides Function LicenceServiceFactory() As API.Framework.Licence.LicenceService
        If IsExcelerator Then
            Return New PLInvoiceExLicence
        End If
        Return New PLInvoiceLicence
    End Function


    Protected Overrides ReadOnly Property AuditItemSaveEvent As String
        Get
            Return "PL Invoice Created"
        End Get
    End Property

    ''' <summary>
    ''' Runs inside the transaction that Save opens. For each batch it switches company, fills any
    ''' blank numbers on its items, then saves the batch.
    ''' </summary>
    Protected Overrides Function SaveBatchList(ByVal batchList As System.Collections.Generic.IEnumerable(Of Finance.Types.Financial.FinancialBatchDTO)) As Boolean
        For Each batch As IFinancialBatch In batchList
            ' The company switch comes before numbering, so the generator calls and SaveBatch for
            ' this batch run after the change. A batch that is not a CompanyBusinessDTO throws
            ' InvalidCastException here.
            ChangeConnectionProvider.ChangeCompany(CType(batch, Prilelia.IxleVo.Common.Types.Data.CompanyBusinessDTO).Company)
            For Each plinvdtl As PL.PLInvoiceDTO In batch.Items
                If String.IsNullOrWhiteSpace(plinvdtl.OurReference) Then
                    ' A negative total takes a credit-note reference. A zero or positive total
                    ' takes an invoice reference. For example, -12.50 goes to the credit-note
                    ' generator and 0.00 goes to the invoice generator. References already
                    ' supplied are kept.
                    If plinvdtl.ItemTotal < 0.0 Then
                        plinvdtl.OurReference = CreditNoteOurReferenceNextNumber.GetNextNumber()
                    Else
                        plinvdtl.OurReference = InvoiceOurReferenceNextNumber.GetNextNumber()
                    End If
                End If
                ' Only generated invoices whose ShortItemNumber is blank get a new number.
                ' Supplied values are kept.
                If plinvdtl.IsInvoiceGenerated AndAlso String.IsNullOrWhiteSpace(plinvdtl.ShortItemNumber) Then
                    plinvdtl.ShortItemNumber = InvoiceNextNumber.GetNextNumber()
                End If
            Next

            SaveBatch(batch)
        Next
        ' Always returns True. A failure reaches Save as an exception, which makes the Spring
        ' TransactionTemplate roll the transaction back.
        Return True
    End Function


    Public Overrides Function Validate(ByVal batchDTO As Prilelia.DTO.Base.MainBusinessDTO) As Collections.Generic.IList(Of Prilelia.DTO.Base.ErrorMessageDTO)
        InternalValidate(CType(batchDTO, Finance.Types.PL.PLInvoiceBaseDTO), True)
        Return batchDTO.ErrorList
    End Function

    Protected Function InternalValidate(plInvoiceBaseDTO As Finance.Types.PL.PLInvoiceBaseDTO, validateOnly As Boolean) As Boolean
        ' The licence is checked first, as FinanceAPI checks it; an unlicensed call throws.
        CheckValidLicence(plInvoiceBaseDTO, 5, 5, 5)
        ResetValidationErrors()
        ' Validate passes True here and Save passes False, so the same validators know whether a
        ' save will follow.
        PLInvoiceValidatorsList.ValidationMode = validateOnly
        Dim returnValue As Boolean = PLInvoiceValidatorsList.Validate(plInvoiceBaseDTO)
        ' The messages land in the DTO's own ErrorList, which Validate returns directly.
        MapMessagesInList(plInvoiceBaseDTO.ErrorList)
        Return returnValue
    End Function


    Public Overrides Function Save(ByVal batchDTO As Prilelia.DTO.Base.MainBusinessDTO) As Prilelia.DTO.Base.MainBusinessDTO
        Dim plInvoiceBaseDTO As IFinancialBase = TryCast(batchDTO, IFinancialBase)

        ' Any DTO that is not IFinancialBase is rejected before splitting or validating.
        If plInvoiceBaseDTO Is Nothing Then
            Throw New Spring.Core.MethodInvocationException("Invalid parameter used in Validate method.  Parameter must be IFinanceBase type")
        End If

        Try
            ' Splitting happens before validation, so Children already holds the batches that are
            ' validated and then saved.
            Me.BatchSplitter.Split(Of Finance.Types.Financial.FinancialBatchDTO)(batchDTO, batchDTO.Children)
            If InternalValidate(CType(plInvoiceBaseDTO, Finance.Types.PL.PLInvoiceBaseDTO), False) Then
                ' With DontSave set, validation runs in full but nothing is written. Only the
                ' errors are copied back.
                If plInvoiceBaseDTO.DontSave Then
                    batchDTO.ErrorList = ErrorList
                    Return plInvoiceBaseDTO
                End If
                Spring.Util.AssertUtils.ArgumentNotNull(TransactionManager, "TransactionManager")
                Dim transactionTemplate As New Spring.Transaction.Support.TransactionTemplate(TransactionManager)

                ' All batches share one transaction. An exception in any batch rolls back every
                ' batch in the call.
                transactionTemplate.Execute(
                    Function()
                        Return SaveBatchList(batchDTO.Children)
                    End Function)
                batchDTO.ErrorList = ErrorList
                Return plInvoiceBaseDTO
            End If

        Catch ex As Exception
            Throw
        End Try

        ' This line is reached when validation fails. Nothing has been saved.
        Return batchDTO
    End Function

End Class
