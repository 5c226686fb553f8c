' Supplies the batch-level validators for sales quotations: a quotation header validator and an
' opportunity validator. Each is resolved lazily by its type name from InstancesManager on first
' read, unless one has already been assigned. The Validators property packs those two into a list
' once and caches it, so the base class sees the same list instance on every read.
Imports System.Collections.Generic
Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Finance.Server.Validation.SOP
Imports Prilelia.Sage200.SalesOrder.Server.Validation.Order
Imports Prilelia.Sage200.Server

Namespace Prilelia.Sage200.SalesOrder.Server.Quotation.Validation
    Public Class SalesQuotationBatchValidatorGroup
        Inherits SalesOrderBatchValidatorGroupBase

        Public Overrides Property SalesOrderValidator As IDTOValidator
            Get
                If _salesOrderValidator Is Nothing Then
                    _salesOrderValidator = InstancesManager.Resolve(Of SalesQuotationValidator)(GetType(SalesQuotationValidator).Name)
                End If
                Return _salesOrderValidator
            End Get
            Set(value As IDTOValidator)
                _salesOrderValidator = value
            End Set
        End Property
        Private _salesOrderValidator As IDTOValidator

        Public Property OpportunityValidator As IDTOValidator
            Get
                If _opportunityValidator Is Nothing Then
                    _opportunityValidator = InstancesManager.Resolve(Of OpportunityValidator)(GetType(OpportunityValidator).Name)
                End If
                Return _opportunityValidator
            End Get
            Set(value As IDTOValidator)
            End Set
        End Property
        Private _opportunityValidator As IDTOValidator

        Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
            Get
                ' The list is built only on first read. Assigning SalesOrderValidator after that
                ' does not change the cached list, so any replacement has to be made before
                ' Validators is first used.
                If _validators Is Nothing Then
                    _validators = New List(Of IDTOValidator)(New IDTOValidator() {SalesOrderValidator, OpportunityValidator})
                End If
                Return _validators
            End Get
        End Property
        Private _validators As List(Of IDTOValidator)
    End Class
End Namespace
