' Assembles the ordered set of validators a single stock DTO passes through: general item checks,
' analysis, memo and comment data, units and locations, spare data, the manufacturing group, stock
' changes and batch/serial traceability. Each validator is resolved by name from InstancesManager
' whenever the Validators property is read. One shared group instance is handed out lazily through
' GetInstance.
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Finance.Server.Validation
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Server.Validation
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Server.Types.Interfaces

Namespace Prilelia.Sage200.Stock.Server.Validation

    Public Class SingleStockValidatorGroup
        Inherits DTOValidatorGroup
        Implements IReset

#Region " Properties "
        ''' <summary>
        ''' Excluded from data contract serialization, so the logger is never part of the serialized
        ''' state of the group.
        ''' </summary>
        <IgnoreDataMember>
        Public Property Logger As ILog
#End Region

#Region " Functions "
        ''' <summary>
        ''' The list is rebuilt on every read, so each get resolves all twenty-two validators again
        ''' and uses whatever InstancesManager returns for each name at that moment.
        ''' </summary>
        Protected Overrides ReadOnly Property Validators As List(Of Prilelia.API.Common.Validation.IDTOValidator)
            Get
                ' The string passed to Resolve is the registration key; spare data uses the
                ' generic SpareDataValidator closed over StockDto under the key
                ' StockSpareDataValidator, and the manufacturing entry is itself a validator
                ' group.
                Dim L As New List(Of Prilelia.API.Common.Validation.IDTOValidator) From {
                    InstancesManager.Resolve(Of ItemExistsValidator)("ItemExistsValidator"),
                    InstancesManager.Resolve(Of NameValidator)("NameValidator"),
                    InstancesManager.Resolve(Of ProductGroupValidator)("ProductGroupValidator"),
                    InstancesManager.Resolve(Of SellingPricesValidator)("SellingPricesValidator"),
                    InstancesManager.Resolve(Of StockItemValidator)("StockItemValidator"),
                    InstancesManager.Resolve(Of SupplierValidator)("SupplierValidator"),
                    InstancesManager.Resolve(Of AnalysisValidator)("AnalysisValidator"),
                    InstancesManager.Resolve(Of AlternativeValidator)("AlternativeValidator"),
                    InstancesManager.Resolve(Of AttachmentAndMemoValidator)("AttachmentAndMemoValidator"),
                    InstancesManager.Resolve(Of CommentsValidator)("CommentsValidator"),
                    InstancesManager.Resolve(Of UnitsOfMeasureValidator)("UnitsOfMeasureValidator"),
                    InstancesManager.Resolve(Of LocationValidator)("LocationValidator"),
                   InstancesManager.Resolve(Of Finance.Server.Validation.SpareDataValidator(Of StockDto))("StockSpareDataValidator"),
                    InstancesManager.Resolve(Of Manufacturing.ManufacturingValidatorsGroup)("ManufacturingValidatorsGroup"),
                    InstancesManager.Resolve(Of StockChangeValidator)("StockChangeValidator"),
                InstancesManager.Resolve(Of BatchAndSerialNumber.DefaultBatchSerialValueValidator)("DefaultBatchSerialValueValidator"),
                     InstancesManager.Resolve(Of BatchAndSerialNumber.CheckForTraceableFieldsValidator)("CheckForTraceableFieldsValidator"),
                    InstancesManager.Resolve(Of BatchAndSerialNumber.BatchAndSerialNumberValidator)("BatchAndSerialNumberValidator"),
                 InstancesManager.Resolve(Of BatchAndSerialNumber.TraceableTypeValidator)("TraceableTypeValidator"),
                    InstancesManager.Resolve(Of BatchAndSerialNumber.BatchTraceableFieldsValidator)("BatchTraceableFieldsValidator"),
                InstancesManager.Resolve(Of BatchAndSerialNumber.ShelfLifeValidator)("ShelfLifeValidator"),
                InstancesManager.Resolve(Of BatchAndSerialNumber.AutomaticTraceableNumberGenerationValidator)("AutomaticTraceableNumberGenerationValidator")
                }
                Return L
            End Get
        End Property
#End Region

#Region " Singleton "
        ''' <summary>
        ''' Because the constructor is public, callers can still create instances separate from the
        ''' shared one returned by GetInstance.
        ''' </summary>
        Public Sub New()
        End Sub

        Private Shared _instance As SingleStockValidatorGroup

        Public Shared ReadOnly Property GetInstance() As SingleStockValidatorGroup
            Get
                ' Created on first access and then reused, so every later GetInstance call returns
                ' the same object.
                If _instance Is Nothing Then
                    _instance = New SingleStockValidatorGroup
                End If
                Return _instance
            End Get
        End Property
#End Region

        Public Sub Reset() Implements IReset.Reset
        End Sub
    End Class

End Namespace
