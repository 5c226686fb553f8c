' Validates a purchase order DTO against Sage 200 and finds, creates or reuses the POPOrderReturn
' it maps to, storing that order on the DTO as SageObject when it succeeds. InternalValidate
' drives the flow: it looks the order up by document number, applies any on-hold change, falls
' back to an external-id lookup, and creates a new order when nothing is found. It then checks the
' authorisation and completed-order warnings and copies supplier, dates, warehouse, spares and
' header fields onto the order. The data access objects are resolved lazily through
' InstancesManager unless assigned first, and subclasses change behaviour through the overridable
' lookup, creation and overwrite members.
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.POP
Imports Prilelia.Sage200.Finance.Server.PurchaseLedger
Imports Prilelia.Sage200.Finance.Server.Stock
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Server.Validation

Imports Sage.Accounting.Common
Imports Sage.Accounting.Exceptions
Imports Sage.Accounting.OrderProcessing
Imports Sage.Accounting.POP
Imports Sage.Accounting.PurchaseLedger
Imports Sage.Accounting.Stock
Imports Sage.Accounting.SystemManager
Imports Sage.Common.DataAccess


Namespace Prilelia.Sage200.Finance.Server.Validation.Order
    Public Class PurchaseOrderValidatorBase
        Inherits DTOWarningValidator(Of PurchaseOrderDTOBase)

        ''' <summary>
        ''' Backing fields stay Nothing until a property getter resolves them or a setter assigns
        ''' them.
        ''' </summary>
        Private _purchaseOrderSDAO As IPurchaseOrderSDAO
        Private _supplierSDAO As ISupplierSDAO
        Private _warehouseSDAO As IWarehouseSDAO

        ''' <summary>
        ''' The getter resolves the implementation by interface name on first use and caches it.
        ''' Assigning a value beforehand replaces that resolution, and assigning Nothing makes the
        ''' next get resolve again.
        ''' </summary>
        Public Property PurchaseOrderSDAO As IPurchaseOrderSDAO
            Get
                If _purchaseOrderSDAO Is Nothing Then
                    _purchaseOrderSDAO = InstancesManager.Resolve(Of IPurchaseOrderSDAO)("IPurchaseOrderSDAO")
                End If
                Return _purchaseOrderSDAO
            End Get
            Set(value As IPurchaseOrderSDAO)
                _purchaseOrderSDAO = value
            End Set
        End Property

        Public Property SupplierSDAO As ISupplierSDAO
            Get
                If _supplierSDAO Is Nothing Then
                    _supplierSDAO = InstancesManager.Resolve(Of ISupplierSDAO)("ISupplierSDAO")
                End If
                Return _supplierSDAO
            End Get
            Set(value As ISupplierSDAO)
                _supplierSDAO = value
            End Set
        End Property

        Public Property WarehouseSDAO As IWarehouseSDAO
            Get
                If _warehouseSDAO Is Nothing Then
                    _warehouseSDAO = InstancesManager.Resolve(Of IWarehouseSDAO)("IWarehouseSDAO")
                End If
                Return _warehouseSDAO
            End Get
            Set(value As IWarehouseSDAO)
                _warehouseSDAO = value
            End Set
        End Property
        ''' <summary>
        ''' The base returns Nothing, so InternalValidate never saves an external id unless a
        ''' subclass supplies this store.
        ''' </summary>
        Protected Overridable ReadOnly Property PurchaseOrderByExternalId As IItemByExternalId(Of POPOrderReturn)
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returning Nothing here sends InternalValidate to the external-id lookup and then to
        ''' creating a new order.
        ''' </summary>
        Protected Overridable Function FindExistingItem(documentNo As String) As POPOrderReturn
            Return PurchaseOrderSDAO.FindPOPOrder(documentNo)
        End Function

        ''' <summary>
        ''' The CanAdd failure throws a plain Exception rather than a SageAccountingException, so
        ''' InternalValidate rethrows it instead of turning it into a message.
        ''' </summary>
        Protected Overridable Function CreatePOPObject(dto As PurchaseOrderDTOBase) As POPOrderReturn
            If ModuleAccessCheck.CanAdd Then

                Dim popOrder As New POPOrder
                Return popOrder
            Else
                Throw New Exception("Cannot create the Purchase order. Access denied.")
            End If
        End Function

        ''' <summary>
        ''' Besides the delivery address, this also copies the document discount, settlement terms
        ''' and creator. The postal name is copied only when non-blank, but the other address fields
        ''' are copied whenever they are not Nothing, so an empty string clears them. Fields set
        ''' before a country-code failure stay on the order.
        ''' </summary>
        Private Function PopulateDeliveryAddress(po As PurchaseOrderDTOBase, popOrder As POPOrderReturn) As Boolean
            If po.OrderDiscountSurchargeDiscount.HasValue Then
                popOrder.DocumentDiscountPercentValue = po.OrderDiscountSurchargeDiscount.Value
            End If

            ' restore originator 
            If Not String.IsNullOrWhiteSpace(po.DocumentCreatedBy) Then
                popOrder.DocumentCreatedBy = po.DocumentCreatedBy
            Else
                ' When the DTO gives no creator, an existing creator is kept and only an order
                ' without one gets the active user name.
                If String.IsNullOrWhiteSpace(popOrder.DocumentCreatedBy) Then
                    ' only change it when is a new order
                    popOrder.DocumentCreatedBy = SageVersionProvider.ActiveUserName
                End If

            End If

            If po.SettlementDiscount.HasValue Then
                popOrder.SettlementDiscPercent = po.SettlementDiscount.Value
            End If
            If po.SettlementDays.HasValue Then
                ' CShort raises an OverflowException for values outside the Short range, and
                ' InternalValidate rethrows it.
                popOrder.SettlementDiscountDays = CShort(po.SettlementDays.Value)
            End If

            If Not String.IsNullOrWhiteSpace(po.PostalName) Then
                popOrder.POPDocDelAddress.PostalName = po.PostalName
            End If
            If po.AddressLine1 IsNot Nothing Then
                popOrder.POPDocDelAddress.AddressLine1 = po.AddressLine1
            End If
            If po.AddressLine2 IsNot Nothing Then
                popOrder.POPDocDelAddress.AddressLine2 = po.AddressLine2
            End If
            If po.AddressLine3 IsNot Nothing Then
                popOrder.POPDocDelAddress.AddressLine3 = po.AddressLine3
            End If
            If po.AddressLine4 IsNot Nothing Then
                popOrder.POPDocDelAddress.AddressLine4 = po.AddressLine4
            End If
            If po.City IsNot Nothing Then
                popOrder.POPDocDelAddress.City = po.City
            End If
            If po.County IsNot Nothing Then
                popOrder.POPDocDelAddress.County = po.County
            End If
            If po.DeliveryPostcode IsNot Nothing Then
                popOrder.POPDocDelAddress.PostCode = po.DeliveryPostcode
            End If
            If po.Country IsNot Nothing Then
                popOrder.POPDocDelAddress.Country = po.Country
            End If
            If po.Telephone IsNot Nothing Then
                popOrder.POPDocDelAddress.TelephoneNo = po.Telephone
            End If
            If po.Fax IsNot Nothing Then
                popOrder.POPDocDelAddress.FaxNo = po.Fax
            End If
            If po.Email IsNot Nothing Then
                popOrder.POPDocDelAddress.EmailAddress = po.Email
            End If
            If po.TaxNumber IsNot Nothing Then
                popOrder.POPDocDelAddress.TaxNo = po.TaxNumber
            End If
            If po.Contact IsNot Nothing Then
                popOrder.POPDocDelAddress.Contact = po.Contact
            End If
            If Not String.IsNullOrWhiteSpace(po.CountryCode) Then
                ' The code is trimmed before lookup; an unknown code adds InValidCountryCode and
                ' stops validation.
                Dim country As CountryCode = Me.PurchaseOrderSDAO.FindCountryByCode(po.CountryCode.Trim())
                If country Is Nothing Then
                    Me.AddMessage("InValidCountryCode")
                    Return False
                Else
                    popOrder.POPDocDelAddress.CountryCode = country
                End If
            End If
            Return True
        End Function
        ''' <summary>
        ''' OnHold is matched case-insensitively and only switches between Outstanding and OnHold.
        ''' For example, "y" on an outstanding order sets dsOnHold and IsStatusChanged, while "Y" on
        ''' a historical order changes nothing. IsOrderOnHold is refreshed from the final status
        ''' even when OnHold is blank.
        ''' </summary>
        Private Function SetDocumentStatus(objectToValidate As PurchaseOrderDTOBase, sopOrder As POPOrderReturn) As Boolean
            If Not String.IsNullOrWhiteSpace(objectToValidate.OnHold) Then
                If Not ValidateYesNo(objectToValidate.OnHold) Then
                    Me.AddMessage("InvalidOnHoldValue")
                    Return False
                Else
                    If objectToValidate.OnHold.ToUpper() = "Y" AndAlso sopOrder.DocumentStatus = DocumentStatusEnum.dsOutstanding Then
                        sopOrder.DocumentStatus = DocumentStatusEnum.dsOnHold
                        objectToValidate.IsStatusChanged = True
                    ElseIf objectToValidate.OnHold.ToUpper() = "N" AndAlso sopOrder.DocumentStatus = DocumentStatusEnum.dsOnHold Then
                        sopOrder.DocumentStatus = DocumentStatusEnum.dsOutstanding
                        objectToValidate.IsStatusChanged = True
                    End If
                End If
            End If
            objectToValidate.IsOrderOnHold = (sopOrder.DocumentStatus = DocumentStatusEnum.dsOnHold)

            Return True
        End Function
        ''' <summary>
        ''' Only "Y" or "N" in any case passes; padded values such as " Y" fail. The caller has
        ''' already rejected blank values.
        ''' </summary>
        Private Function ValidateYesNo(value As String) As Boolean
            Return (value.ToUpper() = "Y" OrElse value.ToUpper() = "N")
        End Function

        ''' <summary>
        ''' Only supplied spares are copied: nullable dates, bits and numbers need a value, and
        ''' texts need to be non-Nothing, so an empty string overwrites existing text. Every path
        ''' returns True.
        ''' </summary>
        Private Function PopulateSpares(objectToValidate As OrderDTO, orderReturn As POPOrderReturn) As Boolean

            If objectToValidate.SpareDate1.HasValue Then
                orderReturn.SpareDate1 = objectToValidate.SpareDate1.Value
            End If

            If objectToValidate.SpareDate2.HasValue Then
                orderReturn.SpareDate2 = objectToValidate.SpareDate2.Value
            End If

            If objectToValidate.SpareDate3.HasValue Then
                orderReturn.SpareDate3 = objectToValidate.SpareDate3.Value
            End If

            If objectToValidate.SpareText1 IsNot Nothing Then
                orderReturn.SpareText1 = objectToValidate.SpareText1
            End If

            If objectToValidate.SpareText2 IsNot Nothing Then
                orderReturn.SpareText2 = objectToValidate.SpareText2
            End If

            If objectToValidate.SpareText3 IsNot Nothing Then
                orderReturn.SpareText3 = objectToValidate.SpareText3
            End If

            If objectToValidate.SpareBit1.HasValue Then
                orderReturn.SpareBit1 = objectToValidate.SpareBit1.Value
            End If

            If objectToValidate.SpareBit2.HasValue Then
                orderReturn.SpareBit2 = objectToValidate.SpareBit2.Value
            End If

            If objectToValidate.SpareBit3.HasValue Then
                orderReturn.SpareBit3 = objectToValidate.SpareBit3.Value
            End If

            If objectToValidate.SpareNumber1.HasValue Then
                orderReturn.SpareNumber1 = objectToValidate.SpareNumber1.Value
            End If

            If objectToValidate.SpareNumber2.HasValue Then
                orderReturn.SpareNumber2 = objectToValidate.SpareNumber2.Value
            End If

            If objectToValidate.SpareNumber3.HasValue Then
                orderReturn.SpareNumber3 = objectToValidate.SpareNumber3.Value
            End If

            Return True

        End Function

        ''' <summary>
        ''' The base returns Nothing, which turns the external-id lookup off.
        ''' </summary>
        Protected Overridable Function FindByExternalId(dto As BusinessDTO) As ExternalIdResult(Of POPOrderReturn)
            Return Nothing
        End Function

        ''' <summary>
        ''' The base allows overwriting, so an order found by external id is always amended unless a
        ''' subclass says otherwise.
        ''' </summary>
        Protected Overridable Function OverwriteOrder(dto As PurchaseOrderDTOBase) As Boolean
            Return True
        End Function

        Protected Overrides Function InternalValidate(objectToValidate As PurchaseOrderDTOBase) As Boolean
            Dim returnOrder As POPOrderReturn = Nothing
            ' These values are set first so every message added later can be formatted with the
            ' account, document number, tax code, country code and on-hold flag.
            MessageParameters = {objectToValidate.Account, objectToValidate.DocumentNo, objectToValidate.TaxCode, objectToValidate.CountryCode, objectToValidate.OnHold}.ToList()
            Try
                If Not String.IsNullOrWhiteSpace(objectToValidate.DocumentNo) Then
                    returnOrder = Me.FindExistingItem(objectToValidate.DocumentNo)
                    'When autogen is on and no document exist no sense continuing 
                    If New POPSetting().AutoGenOrderReturnNos AndAlso returnOrder Is Nothing Then
                        AddMessage("InvalidDocumentNo")
                        Return False
                    End If

                    ' change the status to onhold or outstanding
                    If (returnOrder IsNot Nothing) Then
                        If Not SetDocumentStatus(objectToValidate, returnOrder) Then
                            Return False
                        End If
                    End If

                    ' Status change is the only change allowed
                    If objectToValidate.IsStatusChanged Then
                        If (objectToValidate.IsOrderOnHold).GetValueOrDefault() Then
                            CType(objectToValidate, ExtendedMainBusinessDTO).SageObject = returnOrder
                            Return True
                        End If
                    End If

                End If

                Dim externalIdResult As ExternalIdResult(Of POPOrderReturn) = Nothing
                ' The external-id lookup runs only when the document-number search found nothing
                ' or no number was given.
                If returnOrder Is Nothing Then
                    externalIdResult = Me.FindByExternalId(objectToValidate)

                    ' An order found by external id is refused when OverwriteOrder returns False.
                    If (externalIdResult IsNot Nothing AndAlso externalIdResult.SageObject IsNot Nothing AndAlso (Not Me.OverwriteOrder(objectToValidate))) Then
                        AddMessage("Cannot amend purchase order")
                        Return False
                    End If
                    returnOrder = If(externalIdResult Is Nothing, Nothing, externalIdResult.SageObject)
                End If
                If returnOrder Is Nothing Then

                    If Not ModuleAccessCheck.CanAdd Then
                        Throw New Exception("Access denied. Cannot create new purchase order.")
                    End If

                    If (returnOrder Is Nothing) Then
                        returnOrder = Me.CreatePOPObject(objectToValidate)
                        ' The new order is linked to the external id, which is saved only when a
                        ' subclass supplies the PurchaseOrderByExternalId store.
                        If externalIdResult IsNot Nothing Then
                            externalIdResult.SageObject = returnOrder
                            If Me.PurchaseOrderByExternalId IsNot Nothing Then
                                Me.PurchaseOrderByExternalId.SaveExternalId(externalIdResult)
                            End If
                        End If
                    End If
                ElseIf returnOrder IsNot Nothing Then
                    ' An unauthorised live document needs the AuthorisationWarning acknowledged.
                    ' Otherwise the DTO is marked ignored and validation fails. Historical orders
                    ' skip this check and are handled below.
                    If returnOrder.DocumentType = POPDocumentTypeEnum.dtDocument _
                    AndAlso returnOrder.AuthorisationStatus <> POPAuthorisationStatusEnum.asAuthorised _
                    AndAlso returnOrder.DocumentStatus <> DocumentStatusEnum.dsHistorical Then

                        If Not IgnoreWarning(objectToValidate, "AuthorisationWarning", objectToValidate.DocumentNo) Then
                            CType(objectToValidate, CompanyBusinessDTO).IsIgnored = True
                            Return False
                        End If
                    End If

                    If Not ModuleAccessCheck.CanAmend Then
                        Throw New Exception("Access denied. Cannot amend purchase order.")
                    End If

                    ' For a completed order, an acknowledged warning whose first chosen option is
                    ' not "No" replaces the historical order with a fresh one, which must again
                    ' pass CreatePOPObject's CanAdd check. A first option of "No" fails
                    ' validation, and an unacknowledged warning marks the DTO ignored.
                    If returnOrder.DocumentStatus = DocumentStatusEnum.dsHistorical Then
                        If (IgnoreWarning(objectToValidate, "CompletedOrder", objectToValidate.DocumentNo)) Then

                            If objectToValidate.IgnoreWarnings.Count > 0 AndAlso objectToValidate.IgnoreWarnings.Item(0).SelectedOption.Id = "No" Then
                                Return False
                            Else
                                returnOrder = Nothing
                                returnOrder = Me.CreatePOPObject(objectToValidate)
                            End If
                        Else
                            CType(objectToValidate, CompanyBusinessDTO).IsIgnored = True
                            Return False
                        End If
                    End If
                End If

                ' New orders take the DTO's document number under manual numbering, where it is
                ' required. Under auto-generation they receive a temporary number from
                ' TemporaryDocumentNumberManager.
                If returnOrder.IsNewOrder Then
                    If Not DirectCast(returnOrder.POPLedger.Setting, POPSetting).AutoGenOrderReturnNos Then
                        If (Not String.IsNullOrWhiteSpace(objectToValidate.DocumentNo)) Then
                            returnOrder.DocumentNo = objectToValidate.DocumentNo
                        Else
                            AddMessage("DocumentNoRequired")
                            Return False
                        End If
                    Else
                        returnOrder.DocumentNo = TemporaryDocumentNumberManager.GetNextTemporaryDocumentNumber()
                    End If
                End If

                ' SageObject stays cleared until the final success line, so failures from here on
                ' leave no order on the DTO.
                CType(objectToValidate, ExtendedMainBusinessDTO).SageObject = Nothing

                If String.IsNullOrWhiteSpace(objectToValidate.Account) Then
                    AddMessage("SupplierRequired")
                    Return False
                End If
                Dim supplier As Supplier = SupplierSDAO.GetSupplier(objectToValidate.Account)

                If supplier Is Nothing Then
                    AddMessage("InvalidSupplier")
                    Return False
                End If

                ' check account status
                If SageVersionProvider.SageVersion > 19 AndAlso CInt(supplier.SupplierAccount.Fields("SYSAccountStatusDbKey").Value) = 1 Then
                    AddMessage("HiddenAccount")
                    Return False
                End If

                Dim populateSuccess As Boolean = True

                ' Ex20356Exception from the supplier assignment is reported as AccountOnHold;
                ' other exceptions are rethrown unchanged.
                Try
                    'Assigns the supplier to the currency of the purchase order, 
                    'without that account can handle two currencies.
                    returnOrder.Supplier = supplier
                Catch ex As Ex20356Exception
                    AddMessage("AccountOnHold")
                    Return False
                Catch ex As Exception
                    Throw
                End Try

                ' The exchange rate is applied only to suppliers whose currency is not the base
                ' currency, and only when the DTO supplies one.
                If (Not returnOrder.Supplier.SupplierAccount.Currency.ThisIsBaseCurrency And objectToValidate.ExchangeRate.HasValue) Then
                    returnOrder.ExchangeRate = objectToValidate.ExchangeRate.Value
                End If
                ' The originator name comes from the DTO only when the ledger setting does not
                ' make the logged-on user the order taker.
                If Not DirectCast(returnOrder.POPLedger.Setting, POPSetting).UserLogonAsOrderTaker Then
                    returnOrder.DocumentOriginatorName = objectToValidate.OrderOriginator
                End If

                If (objectToValidate.DocumentDate.HasValue) Then
                    'must trunc before set to just date part
                    returnOrder.DocumentDate = objectToValidate.DocumentDate.Value.Date
                End If


                ' These two delivery-date exception types are registered as allowable warnings for
                ' this order before the requested delivery date is set.
                Sage.Accounting.Application.AllowableWarnings.Add(returnOrder, GetType(DeliveryDateIsEarlierThanOrderDateException))
                Sage.Accounting.Application.AllowableWarnings.Add(returnOrder, GetType(DeliveryDateIsInThePastException))

                If (objectToValidate.RequestDeliveryDate.HasValue) Then
                    'must trunc before set to just date part
                    returnOrder.RequestedDeliveryDate = objectToValidate.RequestDeliveryDate.Value.Date
                End If

                If Not String.IsNullOrWhiteSpace(objectToValidate.AccountDocumentNo) Then
                    returnOrder.SupplierDocumentNo = objectToValidate.AccountDocumentNo
                End If

                ' The warehouse is changed only when SupplyFrom is given, and an unknown warehouse
                ' fails validation.
                If (Not String.IsNullOrWhiteSpace(objectToValidate.SupplyFrom)) Then
                    Dim warehouse As Warehouse = WarehouseSDAO.FindWarehouse(objectToValidate.SupplyFrom)
                    If warehouse Is Nothing Then
                        AddMessage("InvalidSupplierWarehouse")
                        Return False
                    Else
                        returnOrder.Warehouse = warehouse
                    End If
                End If


                'assign document level spares here
                If (Not populateSuccess) Then
                    Return populateSuccess
                End If

                If Not PopulateSpares(objectToValidate, returnOrder) Then
                    AddMessage("InvalidSpares")
                    Return False
                End If

                ' assign header delivery address
                If Not (New Sage.Accounting.Stock.StockSetting).UseMultipleLocations Then
                    If Not Me.PopulateDeliveryAddress(objectToValidate, returnOrder) Then
                        Return False
                    End If
                End If

                ' The populated order is handed back through the DTO only on success.
                CType(objectToValidate, ExtendedMainBusinessDTO).SageObject = returnOrder
                Return True
            Catch ex As SageAccountingException
                AddMessage(ex.Message)
                Return False
            Catch ex As Exception
                Throw
            End Try

        End Function


    End Class

End Namespace
