' Validates a sales order header DTO against Sage 200 and builds or amends the SOPOrderReturn it
' describes, storing that order in the DTO's SageObject only when every step passes.
' InternalValidate first matches an existing order by document number through the subclass's
' FindExistingItem, then by external id, and otherwise creates one through CreateSOPObject. It
' then assigns the document number, customer, exchange rate, dates, warehouse, delivery address,
' tax code and spare fields in that order. Most failures add a message key and return False; Sage
' accounting exceptions become a "Generic" message, and other exceptions propagate. Subclasses
' shape the flow through the abstract finder and creator and the overridable external-id,
' overwrite and CanAmend hooks.
Imports Prilelia.Sage200.Server
Imports Sage.Accounting.Exceptions.Financials
Imports Sage.Accounting.Exceptions.Commercials
Imports Sage.Accounting.OrderProcessing
Imports Sage.Accounting.PriceBook
Imports Sage.Accounting.SOP
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Sage.Accounting.TaxModule
Imports Sage.Accounting.SalesLedger
Imports Sage.Accounting.Stock
Imports Prilelia.Sage200.Finance.Server.Validation.SalesLedger

Namespace Prilelia.Sage200.Finance.Server.Validation.SOP
    ''' <summary>
    ''' Generic unified validator for the sales order header.
    ''' Maybe do not use unless you really understand the design.
    ''' </summary>
    ''' <typeparam name="T">Typ of the DTO this validatior can handle.</typeparam>
    ''' <remarks>This class contains all the validation for the order header. It uses two template methods
    ''' given by sub classes to modify the process or ignore it.
    ''' </remarks>
    Public MustInherit Class SalesOrderValidatorBase(Of T As SalesOrderDTOBase)
        Inherits DTOWarningValidator(Of T)

        Private _customerSDAO As Prilelia.Sage200.Finance.Server.SalesLedger.ICustomerSDAO

        ''' <summary>
        ''' Resolves the customer service by the name "ICustomerSDAO" on first access and caches it
        ''' in the field, so the lookup runs at most once per validator instance; InternalValidate
        ''' uses it to load the order's customer.
        ''' </summary>
        Private ReadOnly Property CustomerSDAO() As Prilelia.Sage200.Finance.Server.SalesLedger.ICustomerSDAO
            Get
                If _customerSDAO Is Nothing Then
                    _customerSDAO = Prilelia.Sage200.Server.InstancesManager.Resolve(Of Prilelia.Sage200.Finance.Server.SalesLedger.ICustomerSDAO)("ICustomerSDAO")
                End If
                Return _customerSDAO
            End Get
        End Property

        Private _taxSDAO As TaxCodesAndTypesSDAO

        ''' <summary>
        ''' Same lazy resolve-and-cache pattern as CustomerSDAO; PopulateTaxCode is the caller that
        ''' turns the DTO's tax code or name into a Sage tax code.
        ''' </summary>
        Private ReadOnly Property TaxAndTypeCodesSDAO() As TaxCodesAndTypesSDAO
            Get
                If _taxSDAO Is Nothing Then
                    _taxSDAO = Prilelia.Sage200.Server.InstancesManager.Resolve(Of TaxCodesAndTypesSDAO)("TaxCodesAndTypesSDAO")
                End If
                Return _taxSDAO

            End Get
        End Property

        Private _warehouseSDAO As Prilelia.Sage200.Finance.Server.Stock.IWarehouseSDAO

        ''' <summary>
        ''' Lazily resolved warehouse service, used only when a new order names a SupplyFrom
        ''' warehouse.
        ''' </summary>
        Private ReadOnly Property WarehouseSDAO() As Prilelia.Sage200.Finance.Server.Stock.IWarehouseSDAO
            Get
                If _warehouseSDAO Is Nothing Then
                    _warehouseSDAO = Prilelia.Sage200.Server.InstancesManager.Resolve(Of Prilelia.Sage200.Finance.Server.Stock.IWarehouseSDAO)("IWarehouseSDAO")
                End If
                Return _warehouseSDAO
            End Get
        End Property

        Private _systemKeyDao As Prilelia.Sage200.Finance.Server.Core.ISystemKeyDAO

        ''' <summary>
        ''' Lazily resolved by the name "SystemKeyDAO" and cached like the other service properties.
        ''' </summary>
        Private ReadOnly Property SystemKeyDAO() As Prilelia.Sage200.Finance.Server.Core.ISystemKeyDAO
            Get
                If _systemKeyDao Is Nothing Then
                    _systemKeyDao = Prilelia.Sage200.Server.InstancesManager.Resolve(Of Prilelia.Sage200.Finance.Server.Core.ISystemKeyDAO)("SystemKeyDAO")
                End If
                Return _systemKeyDao
            End Get
        End Property

        Private _salesOrderByExternalId As IItemByExternalId(Of SOPOrder)
        ''' <summary>
        ''' Returns the handler for the external ids of SOP orders, or Nothing when
        ''' external ids are not used.
        ''' </summary>
        ''' <value>A handler that implements IItemByExternalId</value>
        Protected Overridable ReadOnly Property SalesOrderByExternalId() As IItemByExternalId(Of SOPOrder)
            Get
                ' The base returns Nothing, which turns off the document-number versus external-id
                ' consistency check in InternalValidate and the saving of a new order's external
                ' id; subclasses override this to enable both.
                Return Nothing
            End Get
        End Property

        Protected Overridable Function FindByExternalId(ByVal objectToValidate As T) As ExternalIdResult(Of SOPOrder)
            ' The base returns Nothing, so orders are matched only by document number. An override
            ' returning a result whose SageObject is set makes InternalValidate amend that order;
            ' a result whose SageObject is Nothing gets the newly created order attached and
            ' saved.
            Return Nothing
        End Function

        Protected Overridable Function OverwriteOrder(ByVal dto As SalesOrderDTOBase) As Boolean
            ' Decides whether an order matched by external id may be amended; returning False
            ' fails validation with "Cannot amend Sales order". The base always allows it.
            Return True
        End Function


        ''' <summary>
        ''' Returns the existing order for a document number, or Nothing when none matches; under
        ''' automatic numbering a Nothing result rejects the DTO.
        ''' </summary>
        Protected MustOverride Function FindExistingItem(ByVal documentNo As String) As SOPOrderReturn

        ''' <summary>
        ''' Builds a fresh order for the DTO; called when nothing matched, or when a non-amendable
        ''' order is replaced after the "CompletedOrder" warning is ignored.
        ''' </summary>
        Protected MustOverride Function CreateSOPObject(ByVal dto As T) As SOPOrderReturn

        Protected Overrides Function InternalValidate(ByVal objectToValidate As T) As Boolean
            Dim externalIdResult As ExternalIdResult(Of SOPOrder) = Nothing
            Dim sopOrder As SOPOrderReturn = Nothing

            Try

                ' A document number is used for lookup only when it is not blank; a blank number
                ' skips straight to external-id matching and creation.
                If Not String.IsNullOrWhiteSpace(objectToValidate.DocumentNo) Then

                    sopOrder = FindExistingItem(objectToValidate.DocumentNo)

                    ' Amending needs module permission. This is thrown rather than reported as a
                    ' message, and since it is not a SageAccountingException the outer handler
                    ' rethrows it to the caller.
                    If sopOrder IsNot Nothing AndAlso Not ModuleAccessCheck.CanAmend() Then
                        Throw New Exception("Cannot amend the sales order. Access denied.")
                    End If

                    Dim sopsetting As New SOPSetting

                    ' With automatic numbering the caller cannot choose a new number, so a
                    ' supplied number that matches no order is rejected. With manual numbering an
                    ' unmatched number instead becomes the number of the new order further down.
                    If sopsetting.AutoGenOrderReturnNos Then
                        If sopOrder Is Nothing Then
                            AddMessage("InvalidDocumentNo", objectToValidate.DocumentNo)
                            Return False
                        End If
                    End If

                    If Not sopOrder Is Nothing Then
                        ' The on-hold flag is applied here only to orders found by number;
                        ' SetDocumentStatus fails when OnHold is not a Y/N value.
                        If Not SetDocumentStatus(objectToValidate, sopOrder) Then
                            Return False
                        End If
                    End If

                End If


                If sopOrder Is Nothing Then
                    ' The fallback lookup result is kept even when its SageObject is Nothing, so a
                    ' newly created order can be linked to that external id and saved.
                    externalIdResult = FindByExternalId(objectToValidate)
                    If externalIdResult IsNot Nothing AndAlso externalIdResult.SageObject IsNot Nothing Then
                        If Not OverwriteOrder(objectToValidate) Then
                            AddMessage("Cannot amend Sales order")
                            Return False
                        Else
                            ' The same amend permission rule as for orders found by document
                            ' number.
                            If Not ModuleAccessCheck.CanAmend() Then Throw New Exception("Cannot amend the sales order. Access denied.")
                            sopOrder = externalIdResult.SageObject
                        End If
                    End If
                End If

                ' This check runs only when an order was found, a number was supplied, the server
                ' is not running under Excelerator and a handler exists. For example, DTO number
                ' "SO1 " is trimmed to "SO1" and matches order "SO1", but the request is still
                ' rejected if the handler says the external id does not fit that order.
                If sopOrder IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(objectToValidate.DocumentNo) AndAlso Not ServerAPI.IsExcelerator AndAlso SalesOrderByExternalId IsNot Nothing Then
                    If sopOrder.DocumentNo <> objectToValidate.DocumentNo.TrimEnd OrElse Not SalesOrderByExternalId.ValidExternalId(sopOrder, objectToValidate) Then
                        AddMessage("InconsistentDocumentNumber", objectToValidate.DocumentNo, SalesOrderByExternalId.GetExternalId(sopOrder, objectToValidate))
                        Return False
                    End If
                End If

                If sopOrder Is Nothing Then
                    ' The creation path; if an external-id lookup ran, the new order is attached
                    ' to its result and saved through the handler so later requests find it.
                    sopOrder = Me.CreateSOPObject(objectToValidate)
                    If Not externalIdResult Is Nothing Then
                        externalIdResult.SageObject = sopOrder
                        If SalesOrderByExternalId IsNot Nothing Then
                            SalesOrderByExternalId.SaveExternalId(externalIdResult)
                        End If
                    End If

                Else
                    ' The base CanAmend refuses posted orders. When IgnoreWarning returns True for
                    ' "CompletedOrder", a new order is built from the DTO instead of changing the
                    ' found one; when it returns False, sopOrder stays as found.
                    If Not Me.CanAmend(sopOrder, objectToValidate) Then
                        If IgnoreWarning(objectToValidate, "CompletedOrder", objectToValidate.DocumentNo) Then
                            sopOrder = Me.CreateSOPObject(objectToValidate)
                        End If
                    End If
                End If

                ' Numbering applies only to new orders; existing orders keep their number.
                If sopOrder.IsNewOrder Then

                    ' Only orders and returns honour manual numbering. Every other document type,
                    ' and orders or returns under automatic numbering, gets a number from
                    ' TemporaryDocumentNumberManager.
                    If sopOrder.DocumentType = SOPDocumentTypeEnum.SOPOrder OrElse sopOrder.DocumentType = SOPDocumentTypeEnum.SOPReturn Then

                        If sopOrder.SOPLedger.Setting.AutoGenOrderReturnNos = False Then

                            ' Manual Numbering
                            ' If AutoGenOrderReturnNos is FALSE, then we will be using the Sales Order Number given in the order.

                            If String.IsNullOrWhiteSpace(objectToValidate.DocumentNo) = False Then
                                sopOrder.DocumentNo = objectToValidate.DocumentNo
                            Else
                                AddMessage("DocumentNoRequired")
                                Return False
                            End If

                        Else

                            sopOrder.DocumentNo = Sage.Accounting.Common.TemporaryDocumentNumberManager.GetNextTemporaryDocumentNumber()

                        End If

                    Else

                        sopOrder.DocumentNo = Sage.Accounting.Common.TemporaryDocumentNumberManager.GetNextTemporaryDocumentNumber()

                    End If

                End If

                ' We dont need the temporary objects anylonger so lets be sure to release them.
                objectToValidate.SageObject = Nothing


                ' A customer account reference is mandatory; nothing is looked up without it.
                If String.IsNullOrWhiteSpace(objectToValidate.Account) Then
                    AddMessage("CustomerRequired")
                    Return False
                End If

                ' The account reference is resolved through the lazily created customer service;
                ' an unknown reference is reported with "InvalidCustomer".
                Dim customer As Sage.Accounting.SalesLedger.Customer = Me.CustomerSDAO.GetCustomerData(objectToValidate.Account)

                If customer Is Nothing Then
                    Me.AddMessage("InvalidCustomer", objectToValidate.Account)
                    Return False
                End If

                ' On Sage versions above 19 the account's status key field is read, and a value of
                ' 1 is rejected with the "HiddenAccount" message.
                If SageVersionProvider.SageVersion > 19 Then
                    Dim hiddenStatus As Integer = customer.CustomerAccount.Fields("SYSAccountStatusDbKey").Value
                    If hiddenStatus = 1 Then
                        AddMessage("HiddenAccount")
                        Return False
                    End If
                End If

                ' If the customer is the ledger's configured cash order account, the order is
                ' marked as a cash customer type before the customer is assigned.
                Dim defaultCashCustomer As Sage.Accounting.SalesLedger.Customer = sopOrder.SOPLedger.Setting.CashOrderAccount
                If Not defaultCashCustomer Is Nothing AndAlso defaultCashCustomer.Reference = customer.Reference Then
                    sopOrder.CustomerType = CustomerAccountTypeEnum.Cash

                End If

                Dim accountValidationResult As Boolean = True

                ' Assigning the customer can throw CustomerOnHoldException, which is reported as
                ' "AccountOnHold". Any other exception is rethrown to the outer handler, where
                ' Sage accounting exceptions become a "Generic" message.
                Try
                    sopOrder.Customer = customer
                Catch ex As Sage.Accounting.Exceptions.CustomerOnHoldException
                    AddMessage("AccountOnHold")
                    Return False
                Catch ex As Exception
                    Throw
                End Try

                ' The DTO's exchange rate is applied only for customers in a foreign currency; it
                ' is ignored for base-currency customers, and when it is absent the order keeps
                ' its current rate.
                If sopOrder.Customer.CustomerAccount.Currency.ThisIsBaseCurrency = False Then

                    If objectToValidate.ExchangeRate.HasValue Then
                        sopOrder.ExchangeRate = objectToValidate.ExchangeRate.Value
                    End If
                End If

                If objectToValidate.DocumentDate.HasValue Then
                    ' Only the date part is kept, so a value of 14:30 on a given day is stored as
                    ' midnight of that day.
                    sopOrder.DocumentDate = objectToValidate.DocumentDate.Value.Date
                End If

                ' The DTO's creator is copied only when the ledger does not force the logged-on
                ' user as order taker; PopulateDeliveryAddress later overwrites it with a
                ' non-blank Name regardless of this setting.
                If Not sopOrder.SOPLedger.Setting.UserLogonAsOrderTaker Then

                    sopOrder.DocumentCreatedBy = objectToValidate.DocumentCreatedBy

                End If

                If Not String.IsNullOrWhiteSpace(objectToValidate.AccountDocumentNo) Then

                    sopOrder.CustomerDocumentNo = objectToValidate.AccountDocumentNo

                End If

                ' The warehouse is set only on new orders; an amended order keeps its warehouse
                ' even when SupplyFrom is given.
                If sopOrder.IsNew Then

                    If Not String.IsNullOrWhiteSpace(objectToValidate.SupplyFrom) Then

                        Dim warehouse As Sage.Accounting.Stock.Warehouse = WarehouseSDAO.FindWarehouse(objectToValidate.SupplyFrom)

                        If warehouse Is Nothing Then

                            Me.AddMessage("InvalidCustomerWarehouse", objectToValidate.SupplyFrom)

                            Return False

                        End If

                        sopOrder.Warehouse = warehouse

                    Else

                        ' With no SupplyFrom, the user's default warehouse is used, or an empty
                        ' Warehouse when the user has none.
                        SetDefaultWarehouse(objectToValidate, sopOrder)

                    End If

                End If


                ' PopulateDeliveryAddress also sets discount, priority, settlement terms, tax code
                ' and country; it adds its own messages, so a failure here only stops the flow.
                If Not PopulateDeliveryAddress(objectToValidate, sopOrder) Then
                    accountValidationResult = False
                End If

                If Not accountValidationResult Then
                    Return accountValidationResult
                End If

                ' Spare fields are copied last; a False result is reported as "InvalidSpares".
                If Not PopulateSpares(objectToValidate, sopOrder) Then
                    AddMessage("InvalidSpares")
                    Return False
                End If

                ' Only a fully validated order is published on the DTO for later processing.
                objectToValidate.SageObject = sopOrder

                Return True

            Catch ex As Sage.Accounting.Exceptions.SageAccountingException
                ' Sage accounting exceptions raised by any step become a "Generic" message
                ' carrying the exception text; every other exception, including the access-denied
                ' ones, propagates unchanged.
                AddMessage("Generic", ex.Message())
                Return False
            Catch ex As Exception
                Throw
            End Try

        End Function

        Protected Overridable Function CanAmend(order As SOPOrderReturn, dto As SalesOrderDTOBase) As Boolean
            ' The default rule allows amending an order in any status except Posted; subclasses
            ' may also use the DTO to decide.
            Return order.DocumentStatus <> DocumentStatusEnum.Posted
        End Function

        ''' <summary>
        ''' Copies header options first, then the delivery address, then the tax code and country.
        ''' When UseInvoiceAddress ends up True, it returns before the address, segment check, tax
        ''' code and country, so those DTO fields are ignored.
        ''' </summary>
        Private Function PopulateDeliveryAddress(ByVal salesOrderDto As SalesOrderDTOBase, ByVal sopOrder As SOPOrderReturn) As Boolean

            If Not String.IsNullOrEmpty(salesOrderDto.UseInvoiceAddress) Then

                ' Case-insensitive and trimmed: "y " sets True, while any other non-empty value
                ' such as "N" or "X" sets False; an empty value leaves the order's setting alone.
                sopOrder.UseInvoiceAddress = (salesOrderDto.UseInvoiceAddress.Trim.ToUpper = "Y")

            End If

            If Not String.IsNullOrWhiteSpace(salesOrderDto.OrderDiscountSurchargeType) Then

                ' The discount or surcharge type is resolved by name through a new SalesOrderSDAO
                ' created for this call.
                Dim salesOrderSDAO As New Prilelia.Sage200.Finance.Server.SOP.SalesOrderSDAO()

                sopOrder.DiscountOrSurchargeType = salesOrderSDAO.FindDiscountSurcharge(salesOrderDto.OrderDiscountSurchargeType)

            End If

            If salesOrderDto.OrderDiscountSurchargeDiscount.HasValue Then

                sopOrder.DocumentDiscountPercentValue = salesOrderDto.OrderDiscountSurchargeDiscount.Value

            End If

            If Not String.IsNullOrWhiteSpace(salesOrderDto.OrderPriority) Then

                sopOrder.Priority = salesOrderDto.OrderPriority

            End If

            If Not String.IsNullOrWhiteSpace(salesOrderDto.Name) Then

                ' A non-blank Name always becomes the creator. Otherwise an existing creator is
                ' kept, and a blank one falls back to the active Sage user.
                sopOrder.DocumentCreatedBy = salesOrderDto.Name

            Else

                ' If the order already has a created by populated then leave it, otherwise....

                If String.IsNullOrWhiteSpace(sopOrder.DocumentCreatedBy) Then

                    ' set it to the active user name.
                    sopOrder.DocumentCreatedBy = Me.SageVersionProvider.ActiveUserName


                End If

            End If

            If salesOrderDto.SettlementDiscount.HasValue Then
                sopOrder.SettlementDiscPercent = salesOrderDto.SettlementDiscount.Value
            End If

            If salesOrderDto.SettlementDays.HasValue Then
                sopOrder.SettlementDiscountDays = salesOrderDto.SettlementDays.Value
            End If

            ' With the invoice address in use, no delivery address fields, tax code or country are
            ' applied.
            If sopOrder.UseInvoiceAddress Then
                Return True
            End If

            If Not String.IsNullOrWhiteSpace(salesOrderDto.PostalName) Then
                sopOrder.SOPDocDelAddress.PostalName = salesOrderDto.PostalName
            End If

            ' Address fields are tested for Nothing rather than blank, so an empty string clears
            ' the stored line while an omitted value leaves it unchanged.
            If Not salesOrderDto.AddressLine1 Is Nothing Then
                sopOrder.SOPDocDelAddress.AddressLine1 = salesOrderDto.AddressLine1
            End If

            If Not salesOrderDto.AddressLine2 Is Nothing Then
                sopOrder.SOPDocDelAddress.AddressLine2 = salesOrderDto.AddressLine2
            End If

            If Not salesOrderDto.AddressLine3 Is Nothing Then
                sopOrder.SOPDocDelAddress.AddressLine3 = salesOrderDto.AddressLine3
            End If

            If Not salesOrderDto.AddressLine4 Is Nothing Then
                sopOrder.SOPDocDelAddress.AddressLine4 = salesOrderDto.AddressLine4
            End If

            ' Segmented fields are copied only when the check passes; otherwise validation fails.
            If ValidateSegmentAddressUsage(salesOrderDto, sopOrder) Then

                If Not salesOrderDto.City Is Nothing Then
                    sopOrder.SOPDocDelAddress.City = salesOrderDto.City
                End If

                If Not salesOrderDto.County Is Nothing Then
                    sopOrder.SOPDocDelAddress.County = salesOrderDto.County
                End If

                If Not salesOrderDto.Country Is Nothing Then
                    sopOrder.SOPDocDelAddress.Country = salesOrderDto.Country
                End If

                If Not salesOrderDto.CountryCode Is Nothing Then
                    ' This only sets the Code of the order's current country object; the lookup
                    ' further down replaces the whole object with the validated country.
                    sopOrder.SOPDocDelAddress.CountryCode.Code = salesOrderDto.CountryCode
                End If

            Else
                ' ValidateSegmentAddressUsage has already added "SegmentAddressNotAllowed", so
                ' only the failure is returned.
                Return False
            End If

            If Not salesOrderDto.DeliveryPostcode Is Nothing Then
                sopOrder.SOPDocDelAddress.PostCode = salesOrderDto.DeliveryPostcode
            End If

            If Not salesOrderDto.Telephone Is Nothing Then
                sopOrder.SOPDocDelAddress.TelephoneNo = salesOrderDto.Telephone
            End If

            If Not salesOrderDto.Fax Is Nothing Then
                sopOrder.SOPDocDelAddress.FaxNo = salesOrderDto.Fax
            End If

            If Not salesOrderDto.Email Is Nothing Then
                sopOrder.SOPDocDelAddress.EmailAddress = salesOrderDto.Email
            End If

            If Not salesOrderDto.TaxNumber Is Nothing Then
                sopOrder.SOPDocDelAddress.TaxNo = salesOrderDto.TaxNumber
            End If

            If Not salesOrderDto.Contact Is Nothing Then
                sopOrder.SOPDocDelAddress.Contact = salesOrderDto.Contact
            End If

            ' A tax code failure stops here, before the country code is validated; PopulateTaxCode
            ' has already added its message.
            Dim taxResult As Boolean = PopulateTaxCode(sopOrder, salesOrderDto)

            If Not taxResult Then
                Return False
            End If

            If Not String.IsNullOrWhiteSpace(salesOrderDto.CountryCode) Then

                ' The code is trimmed before lookup; an unknown code is reported with
                ' "InvalidCountryCode" and fails the address.
                Dim country As Sage.Accounting.SystemManager.CountryCode = New Prilelia.Sage200.Finance.Server.SOP.SalesOrderSDAO().FindCountryByCode(salesOrderDto.CountryCode.Trim())

                If country Is Nothing Then
                    Me.AddMessage("InvalidCountryCode", salesOrderDto.CountryCode)
                    Return False
                Else
                    sopOrder.SOPDocDelAddress.CountryCode = country
                End If

            End If

            Return True


        End Function

        Protected Function ValidateSegmentAddressUsage(ByVal salesOrderDto As SalesOrderDTOBase, ByVal sopOrder As SOPOrderReturn) As Boolean

            ' System settings are fetched again on every call, so a change to the
            ' segmented-address option is seen at once.
            Dim sysSettings As Sage.Accounting.SystemManager.SystemSetting = Sage.Accounting.SystemManager.SystemSettingFactory.Factory.Fetch()

            If Not sysSettings.UseSegmentedAddress Then

                ' Without segmented addresses, any non-blank City, County, CountryCode or Country
                ' fails validation. With them, the check always passes.
                If Not String.IsNullOrWhiteSpace(salesOrderDto.City) OrElse Not String.IsNullOrWhiteSpace(salesOrderDto.County) OrElse
                   Not String.IsNullOrWhiteSpace(salesOrderDto.CountryCode) OrElse Not String.IsNullOrWhiteSpace(salesOrderDto.Country) Then

                    AddMessage("SegmentAddressNotAllowed")

                    Return False
                End If

            End If

            Return True

        End Function

        Protected Function PopulateTaxCode(ByVal sopOrder As SOPOrderReturn, ByVal copyFrom As SalesOrderDTOBase) As Boolean

            With copyFrom

                ' With neither a short code nor a name supplied, the order's tax code is left
                ' untouched and the step succeeds.
                If Not .TaxCodeShort.HasValue AndAlso String.IsNullOrWhiteSpace(.TaxCode) Then
                    Return True
                Else

                    Try

                        ' The lookup receives the whole DTO and the cache manager, so it can match
                        ' on the short code, the name or both.
                        Dim taxCode As Sage.Accounting.TaxModule.TaxCode = TaxAndTypeCodesSDAO.GetTaxCode(copyFrom, Me.CacheManager)


                        If taxCode Is Nothing Then
                            If .TaxCodeShort.HasValue Then
                                ' The parameters are set before AddMessage is called with only the
                                ' key; the short code takes priority over the name when both are
                                ' present.
                                MessageParameters = {.TaxCodeShort.ToString}.ToList
                            Else
                                MessageParameters = {.TaxCode}.ToList
                            End If

                            AddMessage("InvalidTaxCode")

                            Return False
                        End If

                        sopOrder.SOPDocDelAddress.TaxCode = taxCode
                        sopOrder.SOPDocDelAddress.TaxCode.Name = taxCode.Name

                        ' The DTO is normalised with the found code's name and number, so later
                        ' steps see both. For example, a DTO given only short code 1 leaves with
                        ' the matching name filled in.
                        .TaxCode = taxCode.Name
                        .TaxCodeShort = taxCode.Code

                        Return True
                    Catch ex As TaxCodeMismatchException
                        MessageParameters = {.TaxCodeShort.ToString(), .TaxCode}.ToList
                        AddMessage("MissMatchTaxNameAndCode")
                        Exit Try
                    End Try


                End If


            End With

            ' Reached only after a tax code mismatch; every other path returns earlier.
            Return False

        End Function


        ''' <summary>
        ''' Toggles only between Normal and DontProcess; orders in any other status are untouched.
        ''' For example, "y" on a Normal order sets DontProcess and IsStatusChanged, while "Y" on an
        ''' order already on DontProcess changes nothing.
        ''' </summary>
        Private Function SetDocumentStatus(ByVal objectToValidate As SalesOrderDTOBase, ByVal sopOrder As SOPOrderReturn) As Boolean

            If Not String.IsNullOrWhiteSpace(objectToValidate.OnHold) Then

                If Not ValidateYesNo(objectToValidate.OnHold) Then
                    AddMessage("InvalidOnHoldValue", objectToValidate.OnHold)
                    Return False
                End If

                With objectToValidate

                    If .OnHold.ToUpper = "Y" Then

                        If sopOrder.DocumentStatus = DocumentStatusEnum.Normal Then
                            sopOrder.DocumentStatus = DocumentStatusEnum.DontProcess
                            objectToValidate.IsStatusChanged = True
                        End If

                    ElseIf .OnHold.ToUpper = "N" Then

                        If sopOrder.DocumentStatus = DocumentStatusEnum.DontProcess Then
                            sopOrder.DocumentStatus = DocumentStatusEnum.Normal
                            objectToValidate.IsStatusChanged = True
                        End If

                    End If

                End With


            End If

            ' IsOrderOnHold reflects the final status even when OnHold was blank, so callers
            ' always get the current hold state.
            objectToValidate.IsOrderOnHold = sopOrder.DocumentStatus = DocumentStatusEnum.DontProcess

            Return True

        End Function


        Private Function ValidateYesNo(ByVal value As String) As Boolean

            ' The comparison ignores case but does not trim, so " Y" is rejected.
            Return value.ToUpper = "Y" OrElse value.ToUpper() = "N"

        End Function


        ''' <summary>
        ''' Nullable spare fields are copied only when they have a value; spare text is copied
        ''' whenever it is not Nothing, so an empty string clears it.
        ''' </summary>
        Private Function PopulateSpares(ByVal objectToValidate As Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header.OrderDTO, ByVal orderReturn As SOPOrderReturn) As Boolean


            If objectToValidate.SpareDate1.HasValue() Then

                orderReturn.SpareDate1 = objectToValidate.SpareDate1.Value()

            End If

            If objectToValidate.SpareDate2.HasValue() Then

                orderReturn.SpareDate2 = objectToValidate.SpareDate2.Value()

            End If

            If objectToValidate.SpareDate3.HasValue() Then

                orderReturn.SpareDate3 = objectToValidate.SpareDate3.Value()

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

            If objectToValidate.SpareBit1.HasValue() Then

                orderReturn.SpareBit1 = objectToValidate.SpareBit1.Value()

            End If

            If objectToValidate.SpareBit2.HasValue() Then

                orderReturn.SpareBit2 = objectToValidate.SpareBit2.Value()

            End If

            If objectToValidate.SpareBit3.HasValue() Then

                orderReturn.SpareBit3 = objectToValidate.SpareBit3.Value()

            End If

            If objectToValidate.SpareNumber1.HasValue() Then

                orderReturn.SpareNumber1 = objectToValidate.SpareNumber1.Value()

            End If

            If objectToValidate.SpareNumber2.HasValue() Then

                orderReturn.SpareNumber2 = objectToValidate.SpareNumber2.Value()

            End If

            If objectToValidate.SpareNumber3.HasValue() Then

                orderReturn.SpareNumber3 = objectToValidate.SpareNumber3.Value()

            End If

            Return True

        End Function


        Protected Sub SetDefaultWarehouse(ByVal objectToValidate As SalesOrderDTOBase, ByVal sopOrderReturn As SOPOrderReturn)

            If sopOrderReturn IsNot Nothing Then

                ' The user's full order entry warehouse is preferred, and its name is written back
                ' to SupplyFrom so the DTO shows the warehouse actually used.
                If sopOrderReturn.SOPUserPermission.FullOrderEntryWarehouse IsNot Nothing Then

                    sopOrderReturn.Warehouse = sopOrderReturn.SOPUserPermission.FullOrderEntryWarehouse

                    objectToValidate.SupplyFrom = sopOrderReturn.Warehouse.Name

                Else

                    ' With no user default, a new empty Warehouse object is assigned and
                    ' SupplyFrom stays blank.
                    Dim warehouse As New Sage.Accounting.Stock.Warehouse

                    sopOrderReturn.Warehouse = warehouse

                End If

            End If

        End Sub

    End Class

End Namespace
