' Validates a purchase order DTO and builds or updates the Sage POP order it describes, leaving it
' on the DTO's SageObject only when every check passes. InternalValidate finds an existing order
' by document number or creates a new one, and uses IgnoreWarning to ask about authorised or
' completed orders. It then assigns the number, supplier, exchange rate, dates, warehouse, spare
' fields and, when multiple locations are off, the delivery address. A request that only toggles
' the on-hold flag stops early after SetDocumentStatus. Data access objects are resolved lazily
' from InstancesManager unless set beforehand.
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header
Imports Prilelia.Sage200.Server
Imports Sage.Accounting.Stock
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Server.Types
Imports Sage.Accounting.PurchaseLedger
Imports Sage.Accounting.POP
Imports Prilelia.DTO.Base

Namespace Prilelia.Sage200.Finance.Server.Validation.Order
    Public Class PurchaseOrderValidator
        Inherits Prilelia.Sage200.Server.Validation.DTOWarningValidator(Of PurchaseOrderDTO)

        ''' <summary>
        ''' These three fields are filled on first use by their properties or injected through the
        ''' setters.
        ''' </summary>
        Private _purchaseOrderSDAO As POP.IPurchaseOrderSDAO
        Private _supplierSDAO As PurchaseLedger.ISupplierSDAO
        Private _warehouseSDAO As Stock.IWarehouseSDAO
        ''' <summary>
        ''' Holds the single shared validator that GetInstance creates on first access.
        ''' </summary>
        Private Shared _instance As API.Common.Validation.IDTOValidator

        ''' <summary>
        ''' The getter resolves the SDAO by its interface name the first time and reuses it
        ''' afterwards; assigning a value replaces it, for example with a test double.
        ''' </summary>
        Public Property PurchaseOrderSDAO As POP.IPurchaseOrderSDAO
            Get
                If _purchaseOrderSDAO Is Nothing Then
                    _purchaseOrderSDAO = InstancesManager.Resolve(Of POP.IPurchaseOrderSDAO)("IPurchaseOrderSDAO")
                End If
                Return _purchaseOrderSDAO
            End Get
            Set(ByVal Value As POP.IPurchaseOrderSDAO)
                _purchaseOrderSDAO = Value
            End Set
        End Property

        Public Property SupplierSDAO As PurchaseLedger.ISupplierSDAO
            Get
                If _supplierSDAO Is Nothing Then
                    _supplierSDAO = InstancesManager.Resolve(Of PurchaseLedger.ISupplierSDAO)("ISupplierSDAO")
                End If
                Return _supplierSDAO
            End Get
            Set(ByVal Value As PurchaseLedger.ISupplierSDAO)
                _supplierSDAO = Value
            End Set
        End Property
        Public Property WarehouseSDAO As Stock.IWarehouseSDAO
            Get
                If _warehouseSDAO Is Nothing Then
                    _warehouseSDAO = InstancesManager.Resolve(Of Stock.IWarehouseSDAO)("IWarehouseSDAO")
                End If
                Return _warehouseSDAO
            End Get
            Set(ByVal Value As Stock.IWarehouseSDAO)
                _warehouseSDAO = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the same validator object on every call after the first.
        ''' </summary>
        Public Shared ReadOnly Property GetInstance As API.Common.Validation.IDTOValidator
            Get
                If _instance Is Nothing Then _instance = New PurchaseOrderValidator()
                Return _instance
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing when no order has this number, which InternalValidate treats as a new
        ''' order.
        ''' </summary>
        Protected Overridable Function FindExistingItem(ByVal documentNo As String) As POPOrderReturn
            Return PurchaseOrderSDAO.FindPOPOrder(documentNo)
        End Function

        ''' <summary>
        ''' The access check is repeated here so that subclasses overriding creation keep the same
        ''' permission rule.
        ''' </summary>
        Protected Overridable Function CreatePOPObject(ByVal dto As PurchaseOrderDTO) As POPOrderReturn
            If Not ModuleAccessCheck.CanAdd Then
                Throw New Exception("Cannot create the Purchase order. Access denied.")
            End If
            Return New POPOrder()
        End Function

        ''' <summary>
        ''' Returns False with a message for a rejected order, returns True once the order is
        ''' populated, and rethrows errors that are not Sage accounting exceptions.
        ''' </summary>
        Protected Overrides Function InternalValidate(ByVal objectToValidate As PurchaseOrderDTO) As Boolean
            With objectToValidate
                MessageParameters = (New String() {.Account, .DocumentNo, .TaxCode, .CountryCode, .OnHold}).ToList()
            End With


            Dim popOrder As POPOrderReturn
            Try
                If Not String.IsNullOrWhiteSpace(objectToValidate.DocumentNo) Then
                    popOrder = FindExistingItem(objectToValidate.DocumentNo)

                    ' With automatic numbering on, a caller cannot choose the number for a new
                    ' order, so a supplied number must match an existing order.
                    If New POPSetting().AutoGenOrderReturnNos AndAlso popOrder Is Nothing Then
                        AddMessage("InvalidDocumentNo")
                        Return False
                    End If
                    If popOrder IsNot Nothing Then
                        SetDocumentStatus(objectToValidate, popOrder)
                    End If

                    ' A pure hold or release request returns here with the existing order attached
                    ' and none of the other DTO fields applied.
                    If objectToValidate.IsStatusChanged Then
                        objectToValidate.SageObject = popOrder

                        Return True
                    End If
                End If

                ' popOrder is still Nothing when no document number was supplied or none matched,
                ' so a new order is created.
                If popOrder Is Nothing Then
                    If Not ModuleAccessCheck.CanAdd Then
                        Throw New Exception("Access denied. Cannot create new purchase order.")
                    End If
                    popOrder = CreatePOPObject(objectToValidate)
                Else
                    ' An order that needs authorisation and is not completed (status 2) triggers a
                    ' Yes-only warning; if it is not accepted, the DTO is marked ignored and
                    ' validation fails.
                    If popOrder.DocumentType = POPDocumentTypeEnum.Order AndAlso
                            popOrder.AuthorisationStatus <> POPAuthorisationStatusEnum.NotRequired AndAlso
                            popOrder.DocumentStatus <> 2 Then 'completed
                        Dim options As New List(Of WarningOption)(New WarningOption() {
                                                         New WarningOption("Yes", "Yes")})
                        If Not IgnoreWarning(objectToValidate, "AuthorisationWarning", New String() {objectToValidate.DocumentNo}, options) Then
                            objectToValidate.IsIgnored = True
                            Return False
                        End If
                    End If

                    If Not ModuleAccessCheck.CanAmend Then
                        Throw New Exception("Access denied. Cannot amend purchase order.")
                    End If

                    ' For a completed order the user picks Yes or No: No stops validation, and Yes
                    ' replaces the completed order with a new order object.
                    If popOrder.DocumentStatus = 2 Then
                        Dim options As New List(Of WarningOption)(New WarningOption() {
                                                         New WarningOption("Yes", "Yes"),
                                                         New WarningOption("No", "No")})
                        If IgnoreWarning(objectToValidate, "CompletedOrder", New String() {objectToValidate.DocumentNo}, options) Then
                            ' The choice is read from the first entry in the DTO's
                            ' ignored-warnings list.
                            If (objectToValidate.IgnoreWarnings(0).SelectedOption.Id = "No") Then
                                Return False
                            Else
                                popOrder = Nothing
                                popOrder = CreatePOPObject(objectToValidate)
                            End If
                        End If
                    End If
                End If


                ' A new order takes the DTO's number when automatic numbering is off, and the
                ' number is then mandatory; otherwise it gets a temporary number.
                If popOrder.IsNewOrder Then
                    If Not popOrder.POPLedger.Setting.AutoGenOrderReturnNos Then
                        If Not String.IsNullOrWhiteSpace(objectToValidate.DocumentNo) Then
                            popOrder.DocumentNo = objectToValidate.DocumentNo
                        Else
                            AddMessage("DocumentNoRequired")
                            Return False
                        End If
                    Else
                        popOrder.DocumentNo = Sage.Accounting.Common.TemporaryDocumentNumberManager.GetNextTemporaryDocumentNumber()
                    End If


                End If

                ' SageObject is cleared so it holds an order only after all the checks below
                ' succeed, when it is set again.
                objectToValidate.SageObject = Nothing

                If String.IsNullOrWhiteSpace(objectToValidate.Account) Then
                    AddMessage("SupplierRequired")
                    Return False
                End If

                Dim supplier = SupplierSDAO.GetSupplier(objectToValidate.Account)
                If supplier Is Nothing Then
                    AddMessage("InvalidSupplier")
                    Return False
                End If

                ' On Sage versions above 19, an account whose status key is 1 is rejected as
                ' hidden.
                If SageVersionProvider.SageVersion > 19 AndAlso CInt(supplier.SupplierAccount.Fields("SYSAccountStatusDbKey").Value) = 1 Then
                    AddMessage("HiddenAccount")
                    Return False
                End If

                Dim result As Boolean = True
                ' Setting the supplier can raise Ex20356Exception, which is reported as
                ' AccountOnHold; any other exception is rethrown.
                Try
                    popOrder.Supplier = supplier
                Catch ex As Sage.Accounting.Exceptions.Ex20356Exception
                    AddMessage("AccountOnHold")
                    Return False
                Catch ex As Exception
                    Throw
                End Try

                ' An exchange rate is applied only for a non-base-currency supplier; the
                ' non-short-circuit And evaluates both sides.
                If (Not popOrder.Supplier.SupplierAccount.Currency.ThisIsBaseCurrency) And objectToValidate.ExchangeRate.HasValue Then
                    popOrder.ExchangeRate = objectToValidate.ExchangeRate.Value
                End If

                ' When the setting uses the logged-on user as order taker, the DTO's originator is
                ' not applied.
                If Not popOrder.POPLedger.Setting.UserLogonAsOrderTaker Then
                    popOrder.DocumentOriginatorName = objectToValidate.OrderOriginator
                End If

                If objectToValidate.DocumentDate.HasValue Then
                    popOrder.DocumentDate = objectToValidate.DocumentDate.Value.Date
                End If

                ' Both delivery-date exceptions are registered as allowable warnings for this
                ' order before the requested delivery date is assigned below.
                Sage.Accounting.Application.AllowableWarnings.Add(popOrder, GetType(Sage.Accounting.Exceptions.DeliveryDateIsEarlierThanOrderDateException))
                Sage.Accounting.Application.AllowableWarnings.Add(popOrder, GetType(Sage.Accounting.Exceptions.DeliveryDateIsInThePastException))

                If objectToValidate.RequestDeliveryDate.HasValue Then
                    popOrder.RequestedDeliveryDate = objectToValidate.RequestDeliveryDate.Value.Date
                End If

                If Not String.IsNullOrWhiteSpace(objectToValidate.AccountDocumentNo) Then
                    popOrder.SupplierDocumentNo = objectToValidate.AccountDocumentNo
                End If

                ' An unknown warehouse code fails validation, while a blank code leaves the
                ' order's warehouse as it is.
                If Not String.IsNullOrWhiteSpace(objectToValidate.SupplyFrom) Then
                    Dim warehouse = WarehouseSDAO.FindWarehouse(objectToValidate.SupplyFrom)
                    If warehouse Is Nothing Then
                        AddMessage("InvalidSupplierWarehouse")
                        Return False
                    Else
                        popOrder.Warehouse = warehouse
                    End If
                End If
                If Not result Then Return result

                If Not PopulateSpares(objectToValidate, popOrder) Then
                    AddMessage("InvalidSpares")
                    Return False
                End If

                ' Discounts, settlement terms, creator and delivery address are applied only when
                ' multiple stock locations are not in use.
                If New StockSetting().UseMultipleLocations = False Then
                    If Not PopulateDeliveryAddress(objectToValidate, popOrder) Then
                        Return False
                    End If
                End If

                objectToValidate.SageObject = popOrder

                Return True
            Catch ex As Sage.Accounting.Exceptions.SageAccountingException
                AddMessage((ex.Message))
                Return False
            Catch ex As Exception
                Throw
            End Try
        End Function


        ''' <summary>
        ''' Despite its name, this method also sets the document discount, settlement terms and
        ''' creator. For address fields, Nothing leaves the value unchanged and an empty string
        ''' clears it, except that PostalName needs non-whitespace text.
        ''' </summary>
        Private Function PopulateDeliveryAddress(ByVal po As PurchaseOrderDTO, ByVal popOrder As POPOrderReturn) As Boolean
            'populate delivery address
            If po.OrderDiscountSurchargeDiscount.HasValue Then popOrder.DocumentDiscountPercentValue = po.OrderDiscountSurchargeDiscount.Value
            ' The creator comes from the DTO if one is given; otherwise an existing value is kept,
            ' and an empty one is set to the active Sage user.
            If Not String.IsNullOrWhiteSpace(po.DocumentCreatedBy) Then
                popOrder.DocumentCreatedBy = po.DocumentCreatedBy
            ElseIf String.IsNullOrWhiteSpace(popOrder.DocumentCreatedBy) Then
                popOrder.DocumentCreatedBy = SageVersionProvider.ActiveUserName
            End If
            If po.SettlementDiscount.HasValue Then popOrder.SettlementDiscPercent = po.SettlementDiscount.Value
            ' CShort throws OverflowException for days outside the Short range, and
            ' InternalValidate rethrows that exception.
            If po.SettlementDays.HasValue Then popOrder.SettlementDiscountDays = CShort(po.SettlementDays.Value)

            If Not String.IsNullOrWhiteSpace(po.PostalName) Then popOrder.POPDocDelAddress.PostalName = po.PostalName
            If po.AddressLine1 IsNot Nothing Then popOrder.POPDocDelAddress.AddressLine1 = po.AddressLine1
            If po.AddressLine2 IsNot Nothing Then popOrder.POPDocDelAddress.AddressLine2 = po.AddressLine2
            If po.AddressLine3 IsNot Nothing Then popOrder.POPDocDelAddress.AddressLine3 = po.AddressLine3
            If po.AddressLine4 IsNot Nothing Then popOrder.POPDocDelAddress.AddressLine4 = po.AddressLine4
            If po.City IsNot Nothing Then popOrder.POPDocDelAddress.City = po.City
            If po.County IsNot Nothing Then popOrder.POPDocDelAddress.County = po.County
            If po.DeliveryPostcode IsNot Nothing Then popOrder.POPDocDelAddress.PostCode = po.DeliveryPostcode
            If po.Country IsNot Nothing Then popOrder.POPDocDelAddress.Country = po.Country
            If po.Telephone IsNot Nothing Then popOrder.POPDocDelAddress.TelephoneNo = po.Telephone
            If po.Fax IsNot Nothing Then popOrder.POPDocDelAddress.FaxNo = po.Fax
            If po.Email IsNot Nothing Then popOrder.POPDocDelAddress.EmailAddress = po.Email
            If po.TaxNumber IsNot Nothing Then popOrder.POPDocDelAddress.TaxNo = po.TaxNumber
            If po.Contact IsNot Nothing Then popOrder.POPDocDelAddress.Contact = po.Contact

            ' The code is trimmed before lookup. An unknown code fails validation, but the address
            ' fields above have already been written to the order.
            If Not String.IsNullOrWhiteSpace(po.CountryCode) Then
                Dim countryCode = PurchaseOrderSDAO.FindCountryByCode(po.CountryCode.Trim())
                If countryCode Is Nothing Then
                    AddMessage("InValidCountryCode")
                    Return False
                Else
                    popOrder.POPDocDelAddress.CountryCode = countryCode
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' OnHold accepts Y or N in any case. For example, "y" on an Active order sets it OnHold
        ''' and flags IsStatusChanged, and orders in other statuses are left unchanged.
        ''' IsOrderOnHold then reports the final status, unless the value was invalid.
        ''' </summary>
        Private Function SetDocumentStatus(ByVal objectToValidate As PurchaseOrderDTO, ByVal sopOrder As POPOrderReturn) As Boolean
            If Not String.IsNullOrWhiteSpace(objectToValidate.OnHold) Then
                If Not ValidateYesNo(objectToValidate.OnHold) Then
                    AddMessage("InvalidOnHoldValue")
                    Return False
                End If
                If objectToValidate.OnHold.ToUpper() = "Y" AndAlso sopOrder.DocumentStatus = Sage.Accounting.OrderProcessing.DocumentStatusEnum.Active Then
                    sopOrder.DocumentStatus = Sage.Accounting.OrderProcessing.DocumentStatusEnum.OnHold
                    objectToValidate.IsStatusChanged = True
                ElseIf objectToValidate.OnHold.ToUpper() = "N" AndAlso sopOrder.DocumentStatus = Sage.Accounting.OrderProcessing.DocumentStatusEnum.OnHold Then
                    sopOrder.DocumentStatus = Sage.Accounting.OrderProcessing.DocumentStatusEnum.Active
                    objectToValidate.IsStatusChanged = True
                End If
            End If
            objectToValidate.IsOrderOnHold = (sopOrder.DocumentStatus = Sage.Accounting.OrderProcessing.DocumentStatusEnum.OnHold)
            Return True
        End Function


        ''' <summary>
        ''' Upper-casing makes the comparison case-insensitive, and surrounding spaces make a value
        ''' invalid.
        ''' </summary>
        Private Function ValidateYesNo(ByVal value As String) As Boolean
            Return (value.ToUpper() = "Y" OrElse value.ToUpper() = "N")
        End Function

        ''' <summary>
        ''' Nullable date, bit and number fields are copied only when they have a value. Text fields
        ''' are copied whenever they are not Nothing, so an empty string clears the stored text.
        ''' </summary>
        Private Function PopulateSpares(ByVal objectToValidate As OrderDTO, ByVal orderReturn As POPOrderReturn) As Boolean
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
    End Class
End Namespace
