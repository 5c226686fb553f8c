' Fills in the order's supply-from warehouse from a configured default when the order asks for the
' default warehouse and names none, and records a Generic message when no default can be obtained.
' The provider is resolved lazily by name from the instances manager, cached in a field, and can
' be replaced through its setter. A single shared instance is exposed through GetInstance.
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Server.Validation.Order
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Validation

Namespace Prilelia.Sage200.Finance.Server.Validation.SOP
    Public Class DefaultWarehouseValidator
        Inherits DTOValidatorBase(Of SalesOrderDTOBase)


#Region "Properties"
        ''' <summary>
        ''' Created once when the type is initialised, and the provider field belongs to the
        ''' instance, so every caller using GetInstance shares one cached provider.
        ''' </summary>
        Private Shared _GetInstance As DefaultWarehouseValidator = New DefaultWarehouseValidator()

        Private _defaultWarehouseProvider As IDefaultWarehouseProvider
        Public Property DefaultWarehouseProvider As IDefaultWarehouseProvider
            Get
                If _defaultWarehouseProvider Is Nothing Then
                    _defaultWarehouseProvider = InstancesManager.Resolve(Of IDefaultWarehouseProvider)("DefaultWarehouseProvider")
                End If
                Return _defaultWarehouseProvider
            End Get
            Set(value As IDefaultWarehouseProvider)
                _defaultWarehouseProvider = value
            End Set
        End Property
#End Region

        Protected Overrides Function InternalValidate(ByVal objectToValidate As SalesOrderDTOBase) As Boolean
            Dim toReturn = True
            ' An explicit SupplyFrom is left untouched: the lookup only runs when
            ' UseDefaultWarehouse is set and the field is empty or whitespace, and otherwise the
            ' result stays True.
            If objectToValidate.SalesOrderBaseDTO.UseDefaultWarehouse AndAlso String.IsNullOrWhiteSpace(objectToValidate.SupplyFrom) Then
                Try
                    objectToValidate.SupplyFrom = DefaultWarehouseProvider.GetDefaultWarehouse()
                    If String.IsNullOrWhiteSpace(objectToValidate.SupplyFrom) Then
                        MessageParameters = {"Default warehouse system key is not configured"}.ToList()
                        AddMessage("Generic")
                        toReturn = False
                    End If
                Catch ex As Exception
                    MessageParameters = {"Whether the prilelia system key table is not created or the default warehouse system key is not configured."}.ToList()
                    AddMessage("Generic")
                    toReturn = False
                End Try
            End If
            Return toReturn
        End Function

        Public Shared ReadOnly Property GetInstance As DefaultWarehouseValidator
            Get
                Return _GetInstance
            End Get
        End Property

    End Class
End Namespace
