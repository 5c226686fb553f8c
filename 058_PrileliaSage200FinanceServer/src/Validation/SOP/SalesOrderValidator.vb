Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Finance.Server.SOP
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Server.Validation.Order
Imports Sage.Accounting.Exceptions
Imports Sage.Accounting.SOP

Namespace Prilelia.Sage200.Finance.Server.Validation.SOP

    ''' <summary>
    '''     This is the validator class used to validate an SalesOrderDTOBase object before creating a Sales Order
    ''' </summary>
    Public Class SalesOrderValidator
        Inherits SalesOrderValidatorBase(Of SalesOrderDTOBase)

        #Region "Private Member Variables"

        Private _salesOrderByExternalId As Global.Prilelia.Sage200.Finance.Server.Validation.Order.SalesOrderByExternalId

        Private Shared _instance As IDTOValidator

#End Region

        #Region "Public Methods and Properties"

        Protected Overrides Function InternalValidate(objectToValidate As SalesOrderDTOBase) As Boolean

            Try

                ' If base validation fails, nothing on the order is changed.
                If Not MyBase.InternalValidate(objectToValidate) Then Return False


                Dim sopOrder As SOPOrderReturn = objectToValidate.SageObject

                'Some of Sage deliveryDate checks are specifically designed for Sage UI. 
                Sage.Accounting.Application.AllowableWarnings.Add(sopOrder, GetType(DeliveryDateIsEarlierThanOrderDateException))
                Sage.Accounting.Application.AllowableWarnings.Add(sopOrder, GetType(DeliveryDateIsInThePastException))

                'as soon as object is saved using SOPOrder.Save(), details lines will be saved with ReqDate and PromDate
                If objectToValidate.RequestDeliveryDate.HasValue Then
                    ' Only the date part is kept, so a value at 15:30 becomes midnight of the same
                    ' day.
                    sopOrder.RequestedDeliveryDate = objectToValidate.RequestDeliveryDate.Value.Date
                End If
                If objectToValidate.PromiseDeliveryDate.HasValue Then
                    sopOrder.PromisedDeliveryDate = objectToValidate.PromiseDeliveryDate.Value.Date
                End If

                If Not PopulatePayment(objectToValidate, sopOrder) Then
                    Return False
                End If

                Return True

            Catch ex As Sage.Accounting.Exceptions.SageAccountingException
                ' Sage accounting errors become a validation message with a False result; every
                ' other exception propagates.
                AddMessage("Generic", ex.Message)
                Return False
            Catch
                Throw
            End Try

        End Function

        ''' <summary>
        ''' Will populate and validate thw fields required for a payment. 
        ''' </summary>
        ''' <param name="salesOrderDto">Input DTO</param>
        ''' <param name="sopOrder">Output SOPOrderReturn object with the specified values.</param>
        ''' <remarks>
        ''' If the <paramref name="salesOrderDto"/> doesn't meet the criteria for the sales order business rules,
        ''' an error message will be added and the method returns False.
        ''' </remarks>
        Protected Overridable Function PopulatePayment(salesOrderDto As SalesOrderDTOBase, sopOrder As SOPOrderReturn) As Boolean
            ' Registered before any early return, so the full-payment warning is tolerated on
            ' every path through this method.
            Sage.Accounting.Application.AllowableWarnings.Add(sopOrder, GetType(OrderHasAssociatedFullPaymentException))

            ' Any case of "Y" with surrounding spaces turns payment on; null, blank or any other
            ' value turns it off.
            If Not String.IsNullOrWhiteSpace(salesOrderDto.RecordPaymentWithOrder) AndAlso salesOrderDto.RecordPaymentWithOrder.Trim().ToUpper() = "Y" Then
                sopOrder.PaymentWithOrder = True
            Else
                sopOrder.PaymentWithOrder = False
            End If

            ' Without payment with order, no payment method is required and no payment field below
            ' is set.
            If Not sopOrder.PaymentWithOrder Then Return True
            If String.IsNullOrWhiteSpace(salesOrderDto.PaymentMethod) Then
                ' A fresh empty list, so no parameters from an earlier message are attached to
                ' this one.
                MessageParameters = New List(Of String)
                AddMessage("PaymentMethodRequired")
                Return False
            End If

            ' Any case of "Y" with surrounding spaces gives a full payment; anything else,
            ' including null, gives a partial payment.
            If Not String.IsNullOrWhiteSpace(salesOrderDto.FullPayment) AndAlso salesOrderDto.FullPayment.Trim().ToUpper() = "Y" Then
                sopOrder.PaymentType = SOPOrderPaymentTypeEnum.Full
            Else
                sopOrder.PaymentType = SOPOrderPaymentTypeEnum.Partial
            End If

            'When partial payment then set the payment value. When FullyPaid is selected then payment is not validated against order amount.
            If salesOrderDto.Payment.HasValue AndAlso sopOrder.PaymentType = SOPOrderPaymentTypeEnum.Partial Then
                sopOrder.PaymentValue = salesOrderDto.Payment.Value
            End If

            If Not String.IsNullOrWhiteSpace(salesOrderDto.PaymentWithOrder) AndAlso salesOrderDto.PaymentWithOrder.Trim().ToUpper() = "Y" Then
                ' Driven by PaymentWithOrder, a separate field from RecordPaymentWithOrder, which
                ' was checked above.
                sopOrder.InvoicePaymentImmediately = True
            Else
                sopOrder.InvoicePaymentImmediately = False
            End If

            If Not String.IsNullOrWhiteSpace(salesOrderDto.PaymentReference) Then
                sopOrder.PaymentReference = salesOrderDto.PaymentReference
            End If
            'The below logic will only go after the  PaymentMethod HasValue. 'If string of the PaymentMethod is null or empty then do not put it on Order. 
            If Not String.IsNullOrWhiteSpace(salesOrderDto.PaymentMethod) Then
                Dim sopPaymentMethod As SOPPaymentMethod = New SalesOrderSDAO().FindPaymentMethod(salesOrderDto.PaymentMethod)
                If sopPaymentMethod Is Nothing Then
                    ' An unknown method fails validation, and the supplied value is reported in
                    ' the message.
                    AddMessage("InvalidPaymentMethod", salesOrderDto.PaymentMethod)
                    Return False
                Else
                    sopOrder.PaymentMethod = sopPaymentMethod
                    ' The bank account always comes from the payment method and cannot be set
                    ' separately.
                    sopOrder.PaymentBankAccount = sopPaymentMethod.PaymentBankAccount
                End If
            End If

            Return True

        End Function


        Protected Overrides Function FindExistingItem(documentNo As String) As SOPOrderReturn

            Return New SalesOrderSDAO().FindSalesOrder(documentNo)

        End Function

        Protected Overrides Function CreateSOPObject(dto As SalesOrderDTOBase) As SOPOrderReturn

            ' Lack of add permission throws instead of adding a message, before any order object
            ' is created.
            If Not MyBase.ModuleAccessCheck.CanAdd() Then Throw New Exception("Cannot create the sales order. Access denied.")

            Return New SOPOrder()

        End Function

        Protected Overrides Function FindByExternalId(objectToValidate As SalesOrderDTOBase) As ExternalIdResult(Of SOPOrder)

            Return SalesOrderByExternalId.GetExistingItem(objectToValidate)

        End Function

        Protected Overrides Function OverwriteOrder(dto As SalesOrderDTOBase) As Boolean

            ' With no external ID field, overwriting is always allowed; otherwise the DTO's flag
            ' decides.
            If String.IsNullOrWhiteSpace(dto.ExternalIDFieldName) Then Return True
            Return dto.CanOverWrite

        End Function

        Protected Overrides ReadOnly Property SalesOrderByExternalId As IItemByExternalId(Of SOPOrder)
            Get
                If _salesOrderByExternalId Is Nothing Then
                    ' Fixed on first access; later changes to IsExcelerator do not affect the
                    ' cached lookup.
                    Dim validationRequired As Boolean = Not MyBase.ServerAPI.IsExcelerator
                    _salesOrderByExternalId = New Global.Prilelia.Sage200.Finance.Server.Validation.Order.SalesOrderByExternalId With {.ValidationRequired = validationRequired}
                End If

                Return _salesOrderByExternalId
            End Get

        End Property

        Public Shared ReadOnly Property GetInstance As IDTOValidator
            Get
                ' One shared validator serves all callers, created on first access.
                If _instance Is Nothing Then
                    _instance = New SalesOrderValidator()
                End If
                Return _instance
            End Get
        End Property

#End Region

    End Class

End Namespace
