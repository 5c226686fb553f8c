' Delete-line validator for sales returns that supplies a new SalesOrderReturnSDAO on every read
' and looks up the Sage return by the DTO's document number. The DTO must be an OrderDTO, or the
' cast in GetSageObject fails.
Imports Prilelia.Sage200.Finance.Server.Validation.SOP
Imports Sage.Accounting.SOP

Namespace Prilelia.Sage200.SalesOrder.Server
Public Class SOPReturnDeleteLineValidator
    Inherits Finance.Server.Validation.SOP.SOPDeleteLineValidator
    Public Overrides ReadOnly Property SalesOrderSDAO As Finance.Server.SOP.SalesOrderSDAOBase
        Get
            Return New SalesOrderReturnSDAO
        End Get
    End Property
    Public Overrides ReadOnly Property GetSageObject(ByVal dto As Finance.Server.Types.SalesOrder.Header.SalesOrderDTOBase) As SOPOrderReturn
        Get
            Return CType(SalesOrderSDAO, SalesOrderReturnSDAO).FindSalesOrderReturn(CType(dto, Finance.Server.Types.OrderProcessing.Header.OrderDTO).DocumentNo)
        End Get
    End Property

End Class
End Namespace
