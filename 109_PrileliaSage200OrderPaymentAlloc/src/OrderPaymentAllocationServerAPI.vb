' Saves a batch of order payment allocations against Sage 200 sales orders. Save first runs
' InternalValidate in Continue mode, which applies the injected validator group to each item and
' then checks invoice allocations with the sales ledger allocation API. If no errors were
' recorded, one transaction updates overpayment orders, saves invoice allocations, records each
' item in the allocation history and commits. Sage objects attached to the items during validation
' stay undisposed between these steps and are released by DisposeSageObjects afterwards.
Imports Prilelia.Sage200.OrderPaymentAllocation.Server.Validators
Imports Prilelia.Sage200.Finance.Server.Types.OrderPaymentAllocation
Imports Prilelia.Sage200.Server.Core
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.OrderPayAllocHistory
Imports Prilelia.Sage200.Finance.Types.OrderPaymentAllocation
Imports Sage.Accounting.SOP
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation
Imports Prilelia.API.Common.Licence
Imports Prilelia.API.Common.Validation

Public Class OrderPaymentAllocationServerAPI
    Inherits S200BusinessAPI
    Implements IOrderPaymentAllocationAPI

    Private _SOPServerAPI As SalesOrder.Server.SalesOrderServerAPI

    Public Property SOPServerAPI As SalesOrder.Server.SalesOrderServerAPI
        Get
            Return _SOPServerAPI
        End Get
        Set(value As SalesOrder.Server.SalesOrderServerAPI)
            _SOPServerAPI = value
        End Set
    End Property

    ''' <summary>
    ''' Validates and saves the invoice allocation that AllocateToInvoiceValidator builds on each
    ''' AllocateToInvoice item.
    ''' </summary>
    Private ReadOnly SalesLedgerAllocationServerAPI As SalesLedgerAllocation.Server.SalesLedgerAllocationServerAPI
    Private ReadOnly _orderPaymentAllocationValidatorGroup As IDTOValidatorGroup
    Private ReadOnly _sopOrderPayAllocHistoryAPI As SopOrderPayAllocHistoryAPI

    Sub New(apiServiceAggregate As IAPIServiceAggregate,
            salesLedgerAllocationAPI As Finance.Types.SalesLedger.Allocation.ISalesLedgerAllocationAPI,
            orderPaymentAllocationValidatorGroup As IDTOValidatorGroup,
            sopOrderPayAllocHistoryAPI As SopOrderPayAllocHistoryAPI)
        MyBase.New(apiServiceAggregate)
        SalesLedgerAllocationServerAPI = salesLedgerAllocationAPI
        _orderPaymentAllocationValidatorGroup = orderPaymentAllocationValidatorGroup
        _sopOrderPayAllocHistoryAPI = sopOrderPayAllocHistoryAPI
    End Sub

    Protected Overrides ReadOnly Property CurrentModule As ModuleTypeEnum
        Get
            Return ModuleTypeEnum.Sales
        End Get
    End Property

    ''' <summary>
    ''' The Finally block disposes the items' Sage objects whether validation fails, the save fails
    ''' or the commit succeeds.
    ''' </summary>
    Public Overrides Function Save(batchDTO As MainBusinessDTO) As MainBusinessDTO
        Try
            Dim dto = DirectCast(batchDTO, OrderPaymentAllocationBaseDTO)

            ' Continue mode keeps the Sage objects alive when every validator passes, which lets
            ' the loop below call Update on them.
            If Me.InternalValidate(batchDTO, Enums.ValidationMode.Continue).ErrorList.Count = 0 Then
                Dim pass = True
                ' When pass ends as False, Commit is never called and the transaction is left
                ' uncommitted when the Using block ends.
                Using transaction As New Sage.ObjectStore.PersistentObjectTransaction()

                    'Order allocations which don't need to call create allocation functions
                    For Each dtoItem In dto.OrderPaymentAllocationList
                        If dtoItem.AllocationMethod = EnumAllocationMethodToUse.AllocateToOverpayments Then

                            ' For an overpayment allocation, the only database work is updating
                            ' the sales order object loaded during validation.
                            DirectCast(DirectCast(dtoItem.SalesOrderDto, ExtendedMainBusinessDTO).SageObject, SOPOrderReturn).Update()

                        ElseIf dtoItem.AllocationMethod = EnumAllocationMethodToUse.AllocateToInvoice Then

                            SalesLedgerAllocationServerAPI.Save(dtoItem.AllocationBaseDTO)

                            ' Ledger errors are copied onto the batch DTO so the caller sees them,
                            ' and the history writes and the commit are then skipped.
                            If dtoItem.AllocationBaseDTO.ErrorList.Count > 0 Then
                                dto.ErrorList.AddRange(dtoItem.AllocationBaseDTO.ErrorList)
                                pass = False
                            End If

                        End If
                    Next

                    'Once all heavy updates complete, commence save to Prilelia data
                    If pass Then
                        ' History rows are written only after every item succeeded, and they share
                        ' the transaction, so they commit together with the allocations. A null
                        ' PaymentReceived is saved as 0.
                        For Each dtoItem In dto.OrderPaymentAllocationList
                            _sopOrderPayAllocHistoryAPI.Save(dtoItem.DocumentNo, dtoItem.SourceID.ToString(), dtoItem.PaymentReference, dtoItem.PaymentReceived.GetValueOrDefault)
                        Next

                        transaction.Commit()
                    End If

                End Using
            End If
        Finally
            DisposeSageObjects(batchDTO)
        End Try

        Return batchDTO
    End Function

    ''' <summary>
    ''' Items are validated one by one, then invoice allocations are checked by the ledger API. In
    ''' FailFirst mode, the first failing item returns the DTO at once, skipping both the ledger
    ''' checks and disposal.
    ''' </summary>
    Protected Overrides Function InternalValidate(batchDTO As MainBusinessDTO, validationMode As Enums.ValidationMode) As MainBusinessDTO
        'Declare
        Dim dto = DirectCast(batchDTO, OrderPaymentAllocationBaseDTO)

        'Iterate over single item
        _orderPaymentAllocationValidatorGroup.ValidationMode = validationMode
        Dim successfulPass As Boolean = True
        For Each allocationItem As Finance.Server.Types.OrderPaymentAllocation.OrderPaymentAllocationDTO In batchDTO.Children
            ' Reset before each run because AllocateToInvoiceValidator reads IsValid and stops
            ' when it is False.
            allocationItem.IsValid = True
            If Not _orderPaymentAllocationValidatorGroup.Validate(allocationItem) Then
                If validationMode = Enums.ValidationMode.FailFirst Then
                    Return batchDTO
                End If
                successfulPass = False
            End If
        Next
        Dim allocationList As List(Of Finance.Server.Types.OrderPaymentAllocation.OrderPaymentAllocationDTO) = dto.OrderPaymentAllocationList
        For Each loopItem In allocationList
            Dim childDto = loopItem
            Select Case childDto.AllocationMethod
                Case Prilelia.Sage200.Finance.Server.Types.OrderPaymentAllocation.EnumAllocationMethodToUse.AllocateToInvoice
                    ' AllocationBaseDTO here is the allocation AllocateToInvoiceValidator built.
                    ' Its errors go to the batch error list, which Save tests before saving.
                    Dim errorList = SalesLedgerAllocationServerAPI.Validate(childDto.AllocationBaseDTO)
                    If (errorList.Count > 0) Then
                        dto.ErrorList.AddRange(errorList)
                    End If

                Case Else

            End Select
        Next

        ' Example: in Continue mode with all validators passing, objects are kept for Save. If any
        ' validator failed, or the mode is anything other than Continue, they are disposed now.
        If Not successfulPass OrElse validationMode <> Enums.ValidationMode.Continue Then
            DisposeSageObjects(batchDTO)
        End If

        Return batchDTO
    End Function

    ''' <summary>
    ''' Releases up to three Sage objects per item: the sales order, the invoice view attached by
    ''' AllocateToInvoiceValidator, and, for overpayment items, the item's own object.
    ''' </summary>
    Private Sub DisposeSageObjects(dto As OrderPaymentAllocationBaseDTO)
        For Each allocationItem In dto.OrderPaymentAllocationList
            If allocationItem.SalesOrderDto IsNot Nothing AndAlso DirectCast((allocationItem.SalesOrderDto), ExtendedMainBusinessDTO).SageObject IsNot Nothing Then
                DirectCast(DirectCast((allocationItem.SalesOrderDto), ExtendedMainBusinessDTO).SageObject, SOPOrderReturn).Dispose()
            End If
            If allocationItem.AllocationBaseDTO IsNot Nothing AndAlso DirectCast(allocationItem.AllocationBaseDTO, ExtendedMainBusinessDTO).SageObject IsNot Nothing Then
                DirectCast(DirectCast(allocationItem.AllocationBaseDTO, ExtendedMainBusinessDTO).SageObject, Views.SOPOrderItemInvoiceItemView).Dispose()
            End If
            ' The overpayment object also has its allowable warnings cleared and its reference set
            ' to Nothing, so a second call finds nothing to dispose.
            If allocationItem.AllocationMethod = EnumAllocationMethodToUse.AllocateToOverpayments AndAlso DirectCast(allocationItem, ExtendedMainBusinessDTO).SageObject IsNot Nothing Then
                Sage.Accounting.Application.AllowableWarnings.DeleteAll(DirectCast(allocationItem, ExtendedMainBusinessDTO).SageObject)
                DirectCast(DirectCast(allocationItem, ExtendedMainBusinessDTO).SageObject, SOPOrderReturn).Dispose()
                DirectCast(allocationItem, ExtendedMainBusinessDTO).SageObject = Nothing
            End If
        Next
    End Sub

    Protected Overrides Function LicenceServiceFactory() As LicenceService
        Return InternalLicenceServiceFactory(Of OrderPaymentAllocationExLicence, OrderPaymentAllocationLicence)()
    End Function

    ''' <summary>
    ''' Save does all of its work itself and never calls this method.
    ''' </summary>
    Public Overrides Function InternalSave(businessDto As MainBusinessDTO) As MainBusinessDTO
        Throw New NotImplementedException()
    End Function
End Class
