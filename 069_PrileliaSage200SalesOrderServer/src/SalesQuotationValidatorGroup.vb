' Validator wiring for sales quotations. The quotation validator group lazily resolves its batch
' validator group from InstancesManager and caches it. SOPDeleteLineValidator points the shared
' delete-line checks at quotation data access.
Imports System.ComponentModel.Design
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.SalesOrder.Server.Quotation.Validation

Namespace Prilelia.Sage200.SalesOrder.Server
    Public Class SalesQuotationValidatorGroup
        Inherits Finance.Server.Validation.SOP.SalesOrderValidatorGroupBase

        Public Overrides ReadOnly Property SalesOrderBatchValidator As Finance.Server.Validation.SOP.SalesOrderBatchValidatorGroupBase
            Get
                If _salesOrderBatchValidator Is Nothing Then
                    ' The lookup key is the literal "SalesQuotationBatchValicatorGroup", not the
                    ' type name, so it only finds an instance registered under that exact
                    ' spelling.
                    _salesOrderBatchValidator = InstancesManager.Resolve(Of SalesQuotationBatchValidatorGroup)("SalesQuotationBatchValicatorGroup")
                End If
                Return _salesOrderBatchValidator
            End Get
        End Property
        Private _salesOrderBatchValidator As Finance.Server.Validation.SOP.SalesOrderBatchValidatorGroupBase
    End Class

    Public Class SOPDeleteLineValidator
        Inherits Finance.Server.Validation.SOP.SOPDeleteLineValidator

        Public Overrides ReadOnly Property SalesOrderSDAO As Finance.Server.SOP.SalesOrderSDAOBase
            Get
                Return New Finance.Server.SOP.SalesQuotationSDAO()
            End Get
        End Property

        Public Overrides ReadOnly Property GetSageObject(dto As Finance.Server.Types.SalesOrder.Header.SalesOrderDTOBase) As Sage.Accounting.SOP.SOPOrderReturn
            Get
                ' A fresh SalesQuotationSDAO is made for this lookup, and the DTO must be an
                ' OrderDTO for its document number to be read.
                Return SalesOrderSDAO.FindQuotation(CType(dto, Finance.Server.Types.OrderProcessing.Header.OrderDTO).DocumentNo)
            End Get
        End Property
    End Class
End Namespace
