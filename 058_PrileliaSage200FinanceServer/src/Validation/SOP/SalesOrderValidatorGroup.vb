' Completes the abstract sales order validator group by supplying its batch validator, which is
' resolved lazily from the instances manager and cached in a field.
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Types

Namespace Prilelia.Sage200.Finance.Server.Validation.SOP
    Public Class SalesOrderValidatorGroup
        Inherits SalesOrderValidatorGroupBase

#Region "Property overrides"
        Private _salesOrderBatchValidator As SalesOrderBatchValidatorGroupBase
        Public Overrides ReadOnly Property SalesOrderBatchValidator As SalesOrderBatchValidatorGroupBase
            Get
                If _salesOrderBatchValidator Is Nothing Then
                    ' The lookup key is used exactly as written and must match the name under
                    ' which the batch group was registered.
                    _salesOrderBatchValidator = InstancesManager.Resolve(Of SalesOrderBatchValidatorGroup)("SalesOrderBatchValicatorGroup")
                End If
                Return _salesOrderBatchValidator
            End Get
        End Property
#End Region
    End Class
End Namespace
