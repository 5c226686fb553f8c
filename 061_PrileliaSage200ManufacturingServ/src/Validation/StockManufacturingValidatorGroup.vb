' Extends the manufacturing validator group with five stock validators: MRP general options, MRP
' information, replenishment options, order batch quantities and warehouse locations. Each
' validator property resolves its implementation by name from InstancesManager on first read,
' unless one was assigned through its setter. The overridden Validators list is built once, from
' the base group's list followed by these five. The shared Instance gives callers one group
' object, created on first access.
Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Stock.Server.Validation.Manufacturing

Namespace Prilelia.Sage200.Manufacturing.Server.Validation
Public Class StockManufacturingValidatorGroup
    Inherits ManufacturingValidatorsGroup

    ''' <summary>
    ''' Backing fields for the five validator properties; each stays Nothing until its getter
    ''' resolves it or its setter assigns one.
    ''' </summary>
    Private _mrpGeneralOptionsValidator As IDTOValidator
    Private _mrpInformationValidator As IDTOValidator
    Private _mrpReplenishmentOptionsValidator As IDTOValidator
    Private _orderBatchQuantitiesValidator As IDTOValidator
    Private _warehouseLocationValidator As IDTOValidator
    ''' <summary>
    ''' Cached combined list; once built it is returned as is, so validators assigned through the
    ''' setters later are not reflected in it.
    ''' </summary>
    Private _validatorList As List(Of IDTOValidator)
    Private Shared _instance As StockManufacturingValidatorGroup

    ''' <summary>
    ''' Kept out of data-contract serialization; when the field is empty, the lazy getter supplies a
    ''' value on the next read.
    ''' </summary>
    <Runtime.Serialization.IgnoreDataMember>
    Public Property MrpGeneralOptionsValidator As IDTOValidator
        Get
            ' Assigning Nothing through the setter makes the next read resolve from
            ' InstancesManager again.
            If _mrpGeneralOptionsValidator Is Nothing Then
                ' Looked up by a registration name equal to the validator type's name, as are the
                ' other four.
                _mrpGeneralOptionsValidator = Prilelia.Sage200.Server.InstancesManager.Resolve(Of MrpGeneralOptionsValidator)("MrpGeneralOptionsValidator")
            End If
            Return _mrpGeneralOptionsValidator
        End Get
        Set(value As IDTOValidator)
            _mrpGeneralOptionsValidator = value
        End Set
    End Property

    <Runtime.Serialization.IgnoreDataMember>
    Public Property MrpInformationValidator As IDTOValidator
        Get
            If _mrpInformationValidator Is Nothing Then
                _mrpInformationValidator = Prilelia.Sage200.Server.InstancesManager.Resolve(Of MrpInformationValidator)("MrpInformationValidator")
            End If
            Return _mrpInformationValidator
        End Get
        Set(value As IDTOValidator)
            _mrpInformationValidator = value
        End Set
    End Property

    <Runtime.Serialization.IgnoreDataMember>
    Public Property MrpReplenishmentOptionsValidator As IDTOValidator
        Get
            If _mrpReplenishmentOptionsValidator Is Nothing Then
                _mrpReplenishmentOptionsValidator = Prilelia.Sage200.Server.InstancesManager.Resolve(Of MrpReplenishmentOptionsValidator)("MrpReplenishmentOptionsValidator")
            End If
            Return _mrpReplenishmentOptionsValidator
        End Get
        Set(value As IDTOValidator)
            _mrpReplenishmentOptionsValidator = value
        End Set
    End Property

    <Runtime.Serialization.IgnoreDataMember>
    Public Property OrderBatchQuantitiesValidator As IDTOValidator
        Get
            If _orderBatchQuantitiesValidator Is Nothing Then
                _orderBatchQuantitiesValidator = Prilelia.Sage200.Server.InstancesManager.Resolve(Of OrderBatchQuantitiesValidator)("OrderBatchQuantitiesValidator")
            End If
            Return _orderBatchQuantitiesValidator
        End Get
        Set(value As IDTOValidator)
            _orderBatchQuantitiesValidator = value
        End Set
    End Property

    <Runtime.Serialization.IgnoreDataMember>
    Public Property WarehouseLocationValidator As IDTOValidator
        Get
            If _warehouseLocationValidator Is Nothing Then
                _warehouseLocationValidator = Prilelia.Sage200.Server.InstancesManager.Resolve(Of WarehouseLocationValidator)("WarehouseLocationValidator")
            End If
            Return _warehouseLocationValidator
        End Get
        Set(value As IDTOValidator)
            _warehouseLocationValidator = value
        End Set
    End Property

    Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
        Get
            ' Built only on the first read; every later read returns this same list.
            If _validatorList Is Nothing Then
                ' The five validators are appended to the list the base property returns, so they
                ' follow the base group's validators in order.
                _validatorList = MyBase.Validators
                ' Reading each property here resolves it if nothing was assigned, so replacements
                ' must be set before this first read to be included.
                _validatorList.AddRange({MrpGeneralOptionsValidator,
                                        MrpInformationValidator,
                                        MrpReplenishmentOptionsValidator,
                                        OrderBatchQuantitiesValidator,
                                        WarehouseLocationValidator})
            End If
            Return _validatorList
        End Get
    End Property

    Public Shared ReadOnly Property Instance As StockManufacturingValidatorGroup
        Get
            ' Created on first access; later calls return the same object, so its cached
            ' validators and list are shared by all callers.
            If _instance Is Nothing Then
                _instance = New StockManufacturingValidatorGroup
            End If
            Return _instance
        End Get
    End Property

End Class
End Namespace
