' Server API for sales returns that layers return-specific data access, validation and permission
' checks over the shared sales order server base. RegisterInstances puts the return validators
' into InstancesManager under names that DeleteValidator and the validator groups later resolve,
' and each public query or permission method first calls RegisterInstancesAndReset. Document
' lookups go through a fresh SalesOrderReturnSDAO that reports progress back to this object, and
' saving posts the Sage return object. Permission checks map to the Sage form authorisation keys
' for entering, amending and viewing returns.
Imports Sage.Accounting.SOP
Imports System.Collections.Generic
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Types.Interfaces

Namespace Prilelia.Sage200.SalesOrder.Server.Returns

    <System.Runtime.Serialization.DataContract()>
    Public Class SalesOrderReturnServerAPI
        Inherits Prilelia.Sage200.Finance.Server.SOP.SalesOrderServerAPIBase

        Protected Overrides ReadOnly Property OrderTypeDesc() As String
            Get
                Return "Return"
            End Get
        End Property

        ''' <summary>
        ''' Kept out of data-contract serialization; each read builds a new SDAO wired to publish
        ''' progress through this API, so no SDAO state carries over between calls.
        ''' </summary>
        <System.Runtime.Serialization.IgnoreDataMember()>
        Public ReadOnly Property SalesOrderReturnSDAO() As ISalesOrderReturnSDAO
            Get
                Dim sdao = New SalesOrderReturnSDAO()
                sdao.ProgressPublisher = Me
                Return sdao
            End Get
        End Property

        Dim _salesReturnValidatorGroup As Finance.Server.Validation.SOP.SalesOrderValidatorGroupBase

        <System.Runtime.Serialization.IgnoreDataMember()>
        Public Overrides ReadOnly Property SalesOrderValidatorGroup() As Finance.Server.Validation.SOP.SalesOrderValidatorGroupBase
            Get
                ' Created on first read and cached, so every later read returns the same
                ' SalesReturnValidatorGroup.
                If _salesReturnValidatorGroup Is Nothing Then
                    _salesReturnValidatorGroup = New SalesReturnValidatorGroup()
                End If
                Return _salesReturnValidatorGroup
            End Get
        End Property

        Public Overrides Sub RegisterInstances()
            MyBase.RegisterInstances()
            ' The return validator is registered with a factory delegate, while the batch group,
            ' line mapping and delete validators are each registered as a single ready-made
            ' instance.
            InstancesManager.Register(Of Validation.SalesReturnValidator)(GetType(Validation.SalesReturnValidator).Name, AddressOf Validation.SalesReturnValidator.GetInstance)
            InstancesManager.Register(Of Validation.SalesReturnBatchValidatorGroup)(GetType(Validation.SalesReturnBatchValidatorGroup).Name, New Validation.SalesReturnBatchValidatorGroup())
            ' Registered under a fixed name rather than a type name, so a resolver has to ask for
            ' exactly "DetailLineMappingValidator" to get the return-specific mapping validator.
            InstancesManager.Register(Of Prilelia.Sage200.Server.Validation.IDTOValidatorReset)("DetailLineMappingValidator", New Finance.Server.Validation.SOP.ReturnDetailLineMappingValidator())
            InstancesManager.Register(Of SOPReturnDeleteLineValidator)(GetType(SOPReturnDeleteLineValidator).Name, New SOPReturnDeleteLineValidator())
        End Sub

        Public Overrides ReadOnly Property DeleteValidator As Object
            Get
                ' Uses the same type-name key as the SOPReturnDeleteLineValidator registration in
                ' RegisterInstances.
                Return InstancesManager.Resolve(Of SOPReturnDeleteLineValidator)(GetType(SOPReturnDeleteLineValidator).Name)
            End Get
        End Property

        Protected Overrides Function GetOrder(documentNo As String) As SOPOrderReturn
            Return SalesOrderReturnSDAO.FindSalesOrderReturn(documentNo)
        End Function

        Public Function GetReturnsByDocumentNumbers(dataArgs As OrderDataServiceArgs) As List(Of Finance.Server.Types.OrderProcessing.Header.OrderDTO)
            RegisterInstancesAndReset()
            ' Permission is checked before any filter is read, so an unauthorised caller gets the
            ' exception even with empty arguments; with no filter codes the method returns Nothing
            ' instead of an unfiltered list.
            If Not CanEnquiry() Then
                Throw New Exception("Access denied. Cannot view returns.")
            End If

            Dim filterCodes = CType(dataArgs.GetTheseCodes, List(Of Object))
            If filterCodes Is Nothing Then
                Return Nothing
            End If

            Return SalesOrderReturnSDAO.GetSalesReturns(dataArgs)
        End Function

        Public Function GetSalesOrderAsReturnsByDocumentNumbers(dataArgs As OrderDataServiceArgs) As List(Of Finance.Server.Types.OrderProcessing.Header.OrderDTO)
            RegisterInstancesAndReset()
            ' Unlike GetReturnsByDocumentNumbers, this path checks the sales order view
            ' permission, not the return view permission.
            If Not CanEnquireSalesOrders() Then
                Throw New Exception("Access denied. Cannot view returns.")
            End If

            Dim filterCodes = CType(dataArgs.GetTheseCodes, List(Of Object))
            If filterCodes Is Nothing Then
                Return Nothing
            End If

            Return SalesOrderReturnSDAO.GetSalesOrdersAsReturns(dataArgs)
        End Function

        Public Function CanEnquireSalesOrders() As Boolean
            RegisterInstancesAndReset()
            Return AuthorisationCheck.IsAllowed("Sage.MMS.SOP.ViewSalesOrderForm")
        End Function

        Protected Overrides Sub InternalSaveSalesItem(sopOrder As SOPOrderReturn, salesOrderDto As Finance.Server.Types.SalesOrder.Header.SalesOrderDTOBase)
            DirectCast(sopOrder, SOPReturn).Post(True)
        End Sub

        Public Overrides Function GetSageObjectForCalculatePrices(dto As Finance.Server.Types.OrderProcessing.Header.OrderDTO) As SOPOrderReturn
            ' Reuses the Sage object already attached to the DTO; the return is looked up by
            ' document number only when none is attached.
            If dto.SageObject IsNot Nothing Then
                Return DirectCast(dto.SageObject, SOPReturn)
            End If

            Return SalesOrderReturnSDAO.FindSalesOrderReturn(dto.DocumentNo)
        End Function

        Public Overrides Sub ConfirmForCalculatePrices(salesOrder As SOPOrderReturn)
            CType(salesOrder, SOPReturn).CalculateValues()
        End Sub

        Public Overrides Function CanAdd() As Boolean
            RegisterInstancesAndReset()
            Return AuthorisationCheck.IsAllowed("Sage.MMS.SOP.EnterNewSalesReturnForm")
        End Function

        Public Overrides Function CanAmend() As Boolean
            RegisterInstancesAndReset()
            Return AuthorisationCheck.IsAllowed("Sage.MMS.SOP.AmendSalesReturnForm")
        End Function

        Public Overrides Function CanEnquiry() As Boolean
            RegisterInstancesAndReset()
            Return AuthorisationCheck.IsAllowed("Sage.MMS.SOP.ViewSalesReturnForm")
        End Function

        Public Overrides Function CanBrowse() As Boolean
            Return CanEnquiry()
        End Function

        Public Overrides Function NeedAccess() As Boolean
            ' OrElse stops at the first granted permission, so a user with add access triggers
            ' only one authorisation check.
            Return CanAdd() OrElse CanAmend() OrElse CanEnquiry()
        End Function

        Protected Overrides Function GetProgressMessage(dto As Finance.Server.Types.SalesOrder.Header.SalesOrderDTOBase, currentRecord As Integer, totalOrders As Integer) As String
            ' For account ABC01 as record 3 of 10 this yields "Saving sales return for an account
            ' ABC01 (3/10)".
            Return String.Format("Saving sales return for an account {0} ({1}/{2})", DirectCast(dto, Finance.Server.Types.OrderProcessing.Header.OrderDTO).Account, currentRecord, totalOrders)
        End Function
    End Class
End Namespace
