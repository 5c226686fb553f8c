' Validates and saves cash book receipt batches. Save splits the batch into child batches and runs
' InternalValidate. When that passes, it writes every child through SaveBatchList inside one
' Spring transaction, so they commit or roll back together. Validate runs the same checks in
' validate-only mode and returns the error list. InternalValidate checks the licence from
' LicenceServiceFactory before it resets errors and runs the shared CashBookValidatorsList.
Imports Prilelia.API.Framework.Exceptions
Imports Prilelia.API.Framework.Licence
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.CB.DTO
Imports Prilelia.IxleVo.Finance.Types.CB
Imports Prilelia.IxleVo.CBReceipts.Validation
Imports Spring.Core
Imports Spring.Util
Imports Spring.Transaction.Support

Public Class CBReceiptsAPI
    Inherits FinanceAPI
    Implements ICBReceiptsAPI

#Region "Public Properties"
    ''' <summary>
    ''' InternalValidate overwrites ValidationMode on this shared validator set at every call, so
    ''' the mode always reflects the latest call.
    ''' </summary>
    Public Property CashBookValidatorsList() As CashBookValidatorsList

#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Public Methods"
    Public Overrides Function Validate(ByVal batchDTO As MainBusinessDTO) As IList(Of ErrorMessageDTO)
        ' The pass or fail result is dropped here, and callers judge success from the returned
        ' error list.
        InternalValidate(batchDTO, True)
        Return batchDTO.ErrorList
    End Function

    Public Overrides Function Save(ByVal batchDTO As MainBusinessDTO) As MainBusinessDTO
        Dim financialBatch As IFinancialBase = TryCast(batchDTO, IFinancialBase)

        If financialBatch Is Nothing Then
            Throw New MethodInvocationException("Invalid parameter used in Validate method.  Parameter must be IFinanceBase type")
        End If
        Try
            ' Splitting runs before validation, and the same Children collection is what
            ' SaveBatchList later receives inside the transaction.
            BatchSplitter.Split(Of FinancialBatchDTO)(batchDTO, batchDTO.Children)

            If InternalValidate(financialBatch) Then

                ' DontSave returns the batch after a successful validation without opening a
                ' transaction or writing anything.
                If financialBatch.DontSave Then
                    batchDTO.ErrorList = ErrorList
                    Return financialBatch
                End If

                AssertUtils.ArgumentNotNull(TransactionManager, "TransactionManager")

                Dim transactionTemplate As TransactionTemplate = New TransactionTemplate(TransactionManager)

                transactionTemplate.Execute(Function() SaveBatchList(CType(batchDTO.Children, IEnumerable(Of FinancialBatchDTO))))

                batchDTO.ErrorList = ErrorList

                Return financialBatch
            End If
        Catch ex As Exception
            Throw
        End Try

        ' Reached only when validation fails, so the batch comes back unsaved.
        Return batchDTO
    End Function

    Protected Function InternalValidate(ByVal cbReceiptsBaseDTO As CBReceiptsBaseDTO, _
                                        Optional ByVal validateOnly As Boolean = False) As Boolean
        ' A failed licence check throws before errors are reset or any validator runs.
        If Not CheckLicence() Then
            Throw New PrileliaLicenceException(_licenceDataDTO.LastError)
        End If
        ResetValidationErrors()

        CashBookValidatorsList.ValidationMode = validateOnly

        Dim result As Boolean = CashBookValidatorsList.Validate(cbReceiptsBaseDTO)
        MapMessagesInList(cbReceiptsBaseDTO.ErrorList)

        Return result
    End Function

    Protected Overrides Function LicenceServiceFactory() As LicenceService
        If IsExcelerator Then
            Return New CBReceiptsExLicence()
        End If
        Return New CBReceiptsLicence()
    End Function
#End Region

#Region "Security and Auditing"

    Protected Overrides ReadOnly Property AuditItemSaveEvent() As String
        Get
            Return "CB Receipt Created"
        End Get
    End Property

#End Region

End Class
