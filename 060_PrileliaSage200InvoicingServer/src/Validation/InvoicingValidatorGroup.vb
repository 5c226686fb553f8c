' Wires invoicing-specific validators into the sales-order validator group. The batch,
' before-confirm and final validators are each resolved by name from InstancesManager on first
' access and cached in a private field. Later reads return that cached instance. The
' BeforeFinalValidation override passes the order to the before-confirm validator and returns its
' verdict.
Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Server.Validation.SOP
Imports Prilelia.Sage200.Server
Imports Sage.MMS.View.Data

Namespace Prilelia.Sage200.Invoicing.Server.Validation

    Public Class InvoicingValidatorGroup
        Inherits SalesOrderValidatorGroupBase

        Private _invoicingBatchValidatorGroup As SalesOrderBatchValidatorGroupBase
        Private _invoicingBeforeConfirmValidator As InvoicingBeforeConfirmValidator
        Private _invoiceFinalValidator As SalesOrderFinalValidatorGroup

        Public Overrides ReadOnly Property SalesOrderBatchValidator As SalesOrderBatchValidatorGroupBase
            Get
                ' Because this group is cached, later reads also reuse the InvoiceValidator that
                ' this batch group has already cached.
                If _invoicingBatchValidatorGroup Is Nothing Then _invoicingBatchValidatorGroup = InstancesManager.Resolve(Of InvoicingBatchValidatorGroup)("InvoicingBatchValidatorGroup")
                Return _invoicingBatchValidatorGroup
            End Get
        End Property

        Public ReadOnly Property BeforeConfirmValidator As IDTOValidator
            Get
                If _invoicingBeforeConfirmValidator Is Nothing Then _invoicingBeforeConfirmValidator = InstancesManager.Resolve(Of InvoicingBeforeConfirmValidator)("InvoicingBeforeConfirmValidator")
                Return _invoicingBeforeConfirmValidator
            End Get

        End Property


        ''' <summary>
        ''' The result depends only on the before-confirm validator, which receives the same order
        ''' DTO it is given here.
        ''' </summary>
        Protected Overrides Function BeforeFinalValidation(objectToValidate As SalesOrderDTOBase) As Boolean
            Return BeforeConfirmValidator.Validate(objectToValidate)
        End Function

        Public Overrides ReadOnly Property SalesOrderFinalValidator As SalesOrderFinalValidatorGroup
            Get
                ' Caching this group does not cache its confirmation validator, because the group
                ' rebuilds its validator list on every read.
                If _invoiceFinalValidator Is Nothing Then _invoiceFinalValidator = InstancesManager.Resolve(Of InvoicingFinalValidatorGroup)("InvoicingFinalValidatorGroup")
                Return _invoiceFinalValidator
            End Get
        End Property
    End Class
End Namespace
