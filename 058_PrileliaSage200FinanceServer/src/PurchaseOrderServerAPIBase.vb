' Server-side base for purchase order operations on Sage 200: validating batches of order DTOs,
' saving them as Sage POP orders, pricing lines without saving, deleting lines, and answering
' lookup and permission queries. Most public entry points first call RegisterInstancesAndReset,
' which, through the RegisterInstances override, puts the SDAO factories and validators into
' InstancesManager; the lazy SDAO properties and the validators resolve from there. Validation
' fills each DTO's SageObject and SageActiveLock, and Save and PopulateValues then work on those
' objects. Every path ends in CleanUp, which discards or just releases those objects and locks.
' Derived classes supply the validator group and the progress text.
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.OrderProcessing
Imports Prilelia.Sage200.Finance.Server.POP
Imports Prilelia.Sage200.Finance.Server.PurchaseLedger
Imports Prilelia.Sage200.Finance.Server.Stock
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.AccountsReceivable
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header
Imports Prilelia.Sage200.Finance.Server.Types.Sales
Imports Prilelia.Sage200.Finance.Server.Types.Stock
Imports Prilelia.Sage200.Finance.Server.Validation
Imports Prilelia.Sage200.Finance.Server.Validation.Detail
Imports Prilelia.Sage200.Finance.Server.Validation.Order
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Deferred
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Server.Types.Interfaces
Imports Sage.Accounting.Application
Imports Sage.Accounting.Common
Imports Sage.Accounting.Exceptions
Imports Sage.Accounting.Exceptions.Commercials
Imports Sage.Accounting.Exceptions.Financials
Imports Sage.Accounting.Financials
Imports Sage.Accounting.Main
Imports Sage.Accounting.POP
Imports Sage.Accounting.ProjectCosting
Imports Sage.Common.Core
Imports Sage.ObjectStore

Namespace Prilelia.Sage200.Finance.Server
    Public MustInherit Class PurchaseOrderServerAPIBase
        Inherits OrderServerAPI

#Region " SDAO instances "

        ''' <summary>
        ''' Backing fields are filled on first use by the properties below, or set directly through
        ''' the setters.
        ''' </summary>
        Private _supplierSDAO As ISupplierSDAO
        Private _purchaseOrderSDAO As IPurchaseOrderSDAO

        <System.Runtime.Serialization.IgnoreDataMember>
        Public Property SupplierSDAO As ISupplierSDAO
            Get
                ' Resolves from InstancesManager only when no instance was set, so
                ' RegisterInstances must have run before the first read.
                If _supplierSDAO Is Nothing Then
                    _supplierSDAO = InstancesManager.Resolve(Of ISupplierSDAO)("ISupplierSDAO")
                End If

                Return _supplierSDAO
            End Get
            Set(value As ISupplierSDAO)
                _supplierSDAO = value
            End Set
        End Property

        <System.Runtime.Serialization.IgnoreDataMember>
        Public Overridable Property PurchaseOrderSDAO() As IPurchaseOrderSDAO
            Get
                ' Overridable, so a derived class can supply its own purchase order data access
                ' without going through InstancesManager.
                If _purchaseOrderSDAO Is Nothing Then
                    _purchaseOrderSDAO = InstancesManager.Resolve(Of IPurchaseOrderSDAO)("IPurchaseOrderSDAO")
                End If

                Return _purchaseOrderSDAO
            End Get
            Set(value As IPurchaseOrderSDAO)
                _purchaseOrderSDAO = value
            End Set
        End Property

#End Region

        Public Overrides Sub RegisterInstances()
            ' Base registrations run first; keys registered here use this class's factories.
            MyBase.RegisterInstances()

            'Sage 200 Standard SDAOs
            InstancesManager.Register(Of IPurchaseOrderSDAO)("IPurchaseOrderSDAO", AddressOf POP.PurchaseOrderSDAO.GetInstance)
            ' IOrderSDAO is mapped to the same factory as IPurchaseOrderSDAO, which is why
            ' GetConfirmations can cast PurchaseOrderSDAO to IOrderSDAO.
            InstancesManager.Register(Of IOrderSDAO)("IOrderSDAO", AddressOf POP.PurchaseOrderSDAO.GetInstance)
            InstancesManager.Register(Of ISupplierSDAO)("ISupplierSDAO", AddressOf PurchaseLedger.SupplierSDAO.GetInstance)
            InstancesManager.Register(Of IStockSDAO)("IStockSDAO", AddressOf StockSDAO.GetInstance)

            'Sage 200 Standard Validators
            InstancesManager.Register(Of PurchaseOrderConfirmValidator)("PurchaseOrderConfirmValidator", New PurchaseOrderConfirmValidator)
            ' Validators are registered as single ready-made instances, while the SDAOs above are
            ' registered as factory delegates.
            InstancesManager.Register(Of DetailRequiredValidator)("DetailRequiredValidator", New DetailRequiredValidator)
            InstancesManager.Register(Of DetailValidator)("DetailValidator", New DetailValidator)
            InstancesManager.Register(Of LineTypeSetterValidator)("LineTypeSetterValidator", New LineTypeSetterValidator)
            InstancesManager.Register(Of DeleteLineValidator)("DeleteLineValidator", New DeleteLineValidator)
        End Sub

        Public Function GetLandedCostTypes() As List(Of CodeAndNameDTO)
            RegisterInstancesAndReset()
            ' Landed cost types come straight from the purchase order SDAO as code and name pairs.
            Return PurchaseOrderSDAO.GetLandedCostTypes()
        End Function

        Public Overrides Function GetProjectItems(projectCode As String) As List(Of ProjectItemForBrowse)
            RegisterInstancesAndReset()
            ' Uses a fixed integration option value cast to the enum, with the final flag set to
            ' False.
            Return ProjectItemSDAO.GetProjectItems(projectCode, CType(11, PCIntegrationOptionTypeEnum), False)
        End Function

        ''' <summary>
        ''' Save does not call RegisterInstancesAndReset itself; InternalValidate does it before
        ''' anything else.
        ''' </summary>
        Public Overrides Function Save(batchDTO As Prilelia.DTO.Base.MainBusinessDTO) As Prilelia.DTO.Base.MainBusinessDTO

            Dim purchaseOrderBatch = DirectCast(batchDTO, POBaseDTOBase) 'from IPInvoiceServerAPI.Save
            'If revalidation is successful
            'We will create within an object store transaction
            'so that we can rollback
            Try
                ' Validation runs in fast mode, so on success the Sage objects and locks stay
                ' attached for saving, and on failure they are cleaned up before returning False.
                If InternalValidate(purchaseOrderBatch, False) Then
                    ' All headers are saved inside one in-memory rollback transaction, and Commit
                    ' is reached only after every header has been processed.
                    Using posTransaction As PersistentObjectTransaction = New PersistentObjectTransaction(RollbackStorageType.InMemory)
                        Dim extendedMainBusinessDTOs = purchaseOrderBatch.Children
                        Dim numberOfRecords = extendedMainBusinessDTOs.Count
                        Dim currentRecord = 1

                        For Each purchaseOrderHeaderDto As PurchaseOrderDTOBase In extendedMainBusinessDTOs
                            Dim purchaseOrder As POPOrderReturn = CType(purchaseOrderHeaderDto.SageObject, POPOrderReturn)
                            ' The message uses the counter before it is incremented, so for the
                            ' first of three orders it reads (1/3) while GetProgressMessage below
                            ' receives 2.
                            Dim message As String = String.Format("Saving purchase order for an account {0} ({1}/{2})", purchaseOrderHeaderDto.Account, currentRecord, numberOfRecords)
                            currentRecord += 1

                            ' Ignored headers still advance the counter but are not saved,
                            ' reordered or reported by RaiseSaveEnd.
                            If purchaseOrderHeaderDto.IsIgnored Then
                                Continue For
                            End If
                            Try
                                ' If a save-start handler returns False, every order in the batch
                                ' is discarded and its lock released, and the batch is returned
                                ' without reaching Commit.
                                If Me.RaiseSaveStart(purchaseOrderHeaderDto) = False Then
                                    CleanUp(purchaseOrderBatch.Children, True, True)
                                    Return batchDTO
                                End If
                                SetProgress(GetProgressMessage(purchaseOrderHeaderDto, currentRecord, numberOfRecords))
                                InternalSavePurchaseItem(purchaseOrder, purchaseOrderHeaderDto, message)
                            Catch ex As Ex20355Exception
                                purchaseOrderHeaderDto.IsOrderOnHold = True
                            End Try
                            'We know the object has a document No
                            'but the dto might not, therefore
                            'we must populate the document no
                            'For new orders the document no will be created when we post so we need to upde the dto
                            purchaseOrderHeaderDto.DocumentNo = purchaseOrder.DocumentNo

                            ' Line reordering is skipped only when the status changed and the
                            ' order is also on hold; otherwise the Sage lines are brought into the
                            ' DTO's order.
                            If Not purchaseOrderHeaderDto.IsStatusChanged OrElse Not purchaseOrderHeaderDto.IsOrderOnHold Then
                                Dim anyDeleted = False
                                'Check for any reordered lines
                                For Each detailDto As PurchaseOrderDetailDTO In purchaseOrderHeaderDto.Children

                                    ' Deleted DTO lines are not matched against the Sage line
                                    ' collection.
                                    If Not detailDto.IsDeleted Then
                                        'See if the sage line and the dto have the same sequence number
                                        Dim index As Integer = purchaseOrder.Lines.IndexOf(detailDto.SageObject)

                                        If index >= 0 Then
                                            'Take the value of the correct enum, then get it as a zero based index
                                            If detailDto.LineSequenceNumber.HasValue AndAlso detailDto.LineSequenceNumber.Value > 0 Then
                                                ' LineSequenceNumber is one-based. For example, a
                                                ' line with sequence 3 found at Sage index 0 is
                                                ' moved from 0 to 2.
                                                Dim dtoIndex = detailDto.LineSequenceNumber.Value - 1
                                                If dtoIndex <> index Then
                                                    purchaseOrder.Lines.Move(index, dtoIndex)
                                                    ' The flag is set whenever any line moved, and it
                                                    ' triggers the second Post below.
                                                    anyDeleted = True
                                                End If
                                            End If
                                        End If
                                    End If

                                Next

                                If anyDeleted Then
                                    ' Posts the order again so the new line order is stored.
                                    purchaseOrder.Post()
                                End If
                            End If


                            Me.RaiseSaveEnd(purchaseOrderHeaderDto)
                        Next

                        posTransaction.Commit()
                    End Using

                    ''All user interaction is finalised, so
                    '' dispose locks and detach objects
                    CleanUp(purchaseOrderBatch.Children, False, True)
                End If

                Return batchDTO
            Catch ex As Exception
                ' Any failure, including one inside the transaction, discards every order in the
                ' batch and releases its lock before the exception is rethrown.
                CleanUp(purchaseOrderBatch.Children, True, True)
                Throw
            End Try

        End Function

        Protected Overridable Sub InternalSavePurchaseItem(popOrder As POPOrderReturn, purchaseOrderDto As PurchaseOrderDTOBase, message As String)

            Try
                ' The value is True only when the status was changed and the DTO asks for the
                ' order to be on hold; an unchanged status counts as not on hold.
                Dim isOrderOnHold As Boolean? = If(purchaseOrderDto.IsStatusChanged, purchaseOrderDto.IsOrderOnHold, False)

                ' An existing order that is being put on hold is only updated, so its lines are
                ' not posted again.
                If Not popOrder.IsNew AndAlso isOrderOnHold AndAlso isOrderOnHold Then
                    popOrder.Update()
                    Exit Sub
                End If

                ' Lines are posted one by one before the header, and children are unlocked before
                ' the header Post.
                SaveLines(popOrder, message)
                popOrder.UnlockChildren()
                popOrder.Post()

            Catch ex As CustomerHasExceededCreditLimitException
                ' A credit limit exception is not rethrown; the DTO is flagged on hold and Save
                ' carries on with the next header.
                purchaseOrderDto.IsOrderOnHold = True
            End Try

        End Sub

        Private Sub SaveLines(popOrder As POPOrderReturn, headerMessage As String)
            ' The ledger's RecordCancelledOrdLines setting is passed to standard and free text
            ' line posts.
            Dim popSetting = popOrder.POPLedger.Setting
            Try
                'run through the lines, saving them
                Dim lineCount = 1

                Dim numberOfLines As Integer = popOrder.Lines.Count
                For Each line As POPOrderReturnLine In popOrder.Lines
                    SetProgress(String.Format(headerMessage & ". Saving line {0}/{1}", lineCount, numberOfLines))
                    lineCount = lineCount + 1

                    ' Each line is cast to its concrete type by LineType before posting; a line
                    ' type not listed here is not posted on its own.
                    Select Case line.LineType

                        Case Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeStandard
                            CType(line, POPStandardItemLine).Post(popSetting.RecordCancelledOrdLines)

                        Case Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeCharge
                            CType(line, POPAdditionalChargeLine).Post()

                        Case Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeFreeText
                            CType(line, POPFreeTextLine).Post(popSetting.RecordCancelledOrdLines)

                        Case Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeComment
                            CType(line, POPCommentLine).Post()

                    End Select
                Next
            Catch ex As Exception
                Throw
            End Try

        End Sub

        ''' <summary>
        ''' Releases the Sage objects built during validation for each order DTO; when cancelOrder
        ''' is True the orders are first discarded.
        ''' </summary>
        Public Sub CleanUp(purchaseOrders As IList, cancelOrder As Boolean, disposeLock As Boolean)
            ''All user interaction is finalised, so
            '' dispose locks and detach objects
            For Each purchaseOrderDTO As PurchaseOrderDTOBase In purchaseOrders
                'dto.SageObject is populated if a record has been saved
                'and there is a datachange event on the DTO.
                'we always detach the new SageObject from the dto
                Try
                    ' Allowable warnings are cleared on the header and its standard item lines
                    ' before the discard, so the registrations made in ConfirmForCalculatePrices
                    ' do not outlive the object.
                    If cancelOrder AndAlso purchaseOrderDTO.SageObject IsNot Nothing Then
                        AllowableWarnings.DeleteAll(purchaseOrderDTO.SageObject)

                        For Each d As PurchaseOrderDetailDTO In purchaseOrderDTO.Children
                            If d.SageObject IsNot Nothing AndAlso TypeOf d.SageObject Is POPStandardItemLine Then
                                AllowableWarnings.DeleteAll(d.SageObject)
                            End If
                        Next

                        CType(purchaseOrderDTO.SageObject, POPOrderReturn).Discard(True)
                    End If

                    ' The object is disposed and detached whether or not it was discarded, so the
                    ' DTO never keeps a released Sage object.
                    If (purchaseOrderDTO.SageObject IsNot Nothing) Then
                        CType(purchaseOrderDTO.SageObject, IDisposable).Dispose()
                        purchaseOrderDTO.SageObject = Nothing
                    End If
                Catch ex As Exception
                    'Just catch any errors as there is no use detaching if we can't

                End Try

                ' Lock disposal has its own Try, so a lock is still released when disposing the
                ' object failed, and one failing order does not stop the rest.
                Try
                    If disposeLock AndAlso purchaseOrderDTO.SageActiveLock IsNot Nothing Then
                        CType(purchaseOrderDTO.SageActiveLock, IDisposable).Dispose()
                    End If
                Catch ex As Exception

                End Try

            Next
        End Sub

        ''' <param name="purchaseOrder">The purchase order to validate</param>
        ''' <param name="validationMode">If we want to fully validate the dtos.  If false we just do any mandatory fields or any field that trigger a sage datachange event for an easier entry</param>
        ''' <param name="doClean">If we want to clean up after a validation failure. </param>
        ''' <returns>Return the action result.</returns>
        Protected Overridable Function InternalValidate(purchaseOrder As POBaseDTOBase, validationMode As Boolean, Optional doClean As Boolean = True) As Boolean
            ' result starts as False, so if validation throws or the start event cancels it, the
            ' Finally block still cleans up when doClean is set.
            Dim result As Boolean
            RegisterInstancesAndReset()

            Try
                ' FastValidate is the inverse of validationMode: Save passes False for the quicker
                ' check, while Validate and CalculatePrices pass True.
                PurchaseOrderValidatorGroup.FastValidate = Not validationMode
                ' A validation-start handler returning False reports failure without running the
                ' validator group.
                If RaiseValidationStart(purchaseOrder) = False Then
                    Return False
                End If
                result = PurchaseOrderValidatorGroup.Validate(purchaseOrder)
                RaiseValidationEnd(purchaseOrder)
                Return result
            Catch ex As Exception
                Throw
            Finally
                ' Cleanup happens on failure, and after any full validation, because only Save
                ' goes on to use the objects. CalculatePrices passes doClean False so
                ' PopulateValues can still read them.
                If doClean AndAlso (result = False OrElse validationMode = True) Then
                    CleanUp(purchaseOrder.Children, True, True)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Saves the batch and then, if no errors were recorded, checks that each listed order can
        ''' be found by its document number.
        ''' </summary>
        Public Function SaveAndGeneratorPO(batchDTO As Prilelia.DTO.Base.Core.IMainBusinessObject) As Boolean
            Dim res = Save(DirectCast(batchDTO, Prilelia.DTO.Base.MainBusinessDTO))
            Dim purchaseOrder As POPOrders
            If Not res.HasErrors Then
                With DirectCast(batchDTO, PurchaseOrderBaseDTO)
                    For Each s As PurchaseOrderDTO In .PurchaseOrderList
                        purchaseOrder = New Sage.Accounting.POP.POPOrders
                        ' Each order is looked up with a fresh POPOrders query filtered on
                        ' DocumentNo; the first one not found throws.
                        purchaseOrder.Query.Filters.Add(New Sage.ObjectStore.Filter("DocumentNo", s.DocumentNo))
                        purchaseOrder.Find()
                        If purchaseOrder.First Is Nothing Then Throw New Exception("Invalid order number:" & s.DocumentNo)
                    Next
                End With
            End If

            ' True is returned whether or not the save reported errors.
            Return True
        End Function

        ''' <summary>
        ''' Reuses the Sage object attached by validation, falls back to a lookup by document
        ''' number, and creates a new order only when neither is available.
        ''' </summary>
        Public Overridable Function GetSageObjectForCalculatePrices(dto As OrderDTO) As POPOrderReturn
            If (dto.SageObject IsNot Nothing) Then
                Return CType(dto.SageObject, POPOrder)
            End If

            If dto.DocumentNo IsNot Nothing Then
                Return PurchaseOrderSDAO.FindPOPOrder(dto.DocumentNo)
            End If

            Return New POPOrderReturn
        End Function

        Overridable Sub ConfirmForCalculatePrices(purchaseOrder As POPOrderReturn)
' Each time confirmation raises this exception, the exception type is added to the order's
' allowable warnings and Confirm is tried again.
ConfirmOrder:
            Try
                purchaseOrder.Confirm()
            Catch ex As Ex20355Exception
                AllowableWarnings.Add(purchaseOrder, GetType(Ex20355Exception))
                GoTo ConfirmOrder
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' 1) Build the purchase order and the lines
        ''' 2) Confirm the purchase order but for not to display confirmation message and don't save
        ''' 3) Populate all the values to DTOs so that the UI layer can pick values up 
        ''' </summary>
        Protected Function PopulateValues(batchDTO As POBaseDTOBase) As POBaseDTOBase
            ' Runs on Sage objects left attached by InternalValidate, which CalculatePrices calls
            ' with cleanup turned off.
            For Each purchaseOrderDto As PurchaseOrderDTOBase In batchDTO.Children
                'So lets add the lines and confirm.
                'I want to get the price for every type of lines as UI layer uses this to maintain the order of
                'the lines. Therefore we need to stick with one sage confirm method to maintain the consistency.
                'PurchaseOrder.ConfirmAndValid can't sage line value as UI layer will just ignore service and freeText lines
                'so we can't use Purchase.Confirm
                Dim popOrder = GetSageObjectForCalculatePrices(purchaseOrderDto)

                ' If no order object is obtained, the remaining headers are left unpriced and the
                ' batch is returned as it is.
                If popOrder Is Nothing Then
                    Return batchDTO
                End If

                ' Each line's Sage object is added to the order before Confirm, so every line type
                ' is priced in a single confirmation.
                For Each lineDTO As PurchaseOrderDetailDTO In purchaseOrderDto.Children
                    Dim orderLine = CType(lineDTO.SageObject, POPOrderReturnLine)
                    popOrder.Lines.Add(orderLine)
                Next

                ConfirmForCalculatePrices(popOrder)

                For Each lineDTO As PurchaseOrderDetailDTO In purchaseOrderDto.Children
                    Dim outputLine = CType(lineDTO.SageObject, POPOrderReturnLine)

                    ' Values are copied back from the same Sage line objects after Confirm has
                    ' recalculated them.
                    lineDTO.UnitPrice = outputLine.UnitBuyingPrice
                    lineDTO.LineNet = outputLine.LineTotalValue
                    lineDTO.LineTaxValue = CType(outputLine, Sage.Accounting.PersistentPOPOrderReturnLine).LineTaxValue()
                    ' Gross is net plus tax, for example a net of 100 with tax of 20 gives 120.
                    lineDTO.LineGross = CType(outputLine, Sage.Accounting.PersistentPOPOrderReturnLine).LineTotalValue + CType(outputLine, Sage.Accounting.PersistentPOPOrderReturnLine).LineTaxValue()
                    ' Need to write UnitDiscount as a fixed amount because the overrided price has been stored as a fixed amount
                    'If UnitDiscount is % we need to store it as % because Sage UI will display a list of %
                    lineDTO.UnitDiscount = If(String.IsNullOrWhiteSpace(lineDTO.UnitDiscount) OrElse Not lineDTO.UnitDiscount.EndsWith("%"), outputLine.UnitDiscountValue.ToString(), lineDTO.UnitDiscount)
                    ' Carries the pricing unit description from the line onto the DTO.
                    lineDTO.SellingPriceUnit = outputLine.PricingUnitDescription
                Next
            Next
            Return batchDTO
        End Function

        Public Overrides Function CalculatePrices(batchDTO As Prilelia.DTO.Base.Core.IMainBusinessObject) As Prilelia.DTO.Base.Core.IMainBusinessObject
            Try
                RegisterInstancesAndReset()

                Dim purchaseOrderBaseDto As POBaseDTOBase = DirectCast(batchDTO, POBaseDTOBase)

                'Indicates we don't want to delete the non-existed lines for the Calculate Price method
                For Each child As PurchaseOrderDTOBase In purchaseOrderBaseDto.Children
                    ' Turned off on every header before validation, so lines missing from the DTO
                    ' are not deleted while only pricing.
                    child.DeleteNonExistingLine = False
                Next

                ' Prices are filled in only when full validation succeeds; otherwise the batch
                ' comes back with its error list unchanged.
                If InternalValidate(purchaseOrderBaseDto, True, False) Then
                    purchaseOrderBaseDto = PopulateValues(purchaseOrderBaseDto)
                End If

                Return batchDTO
            Catch ex As Exception
                Throw
            Finally
                ' The Sage objects are always discarded and locks released here, because nothing
                ' is saved while calculating prices.
                CleanUp(batchDTO.Children, True, True)
            End Try
        End Function

        Public Overrides Function Validate(batchDTO As Prilelia.DTO.Base.MainBusinessDTO) As IList(Of ErrorMessageDTO)
            Try
                ' The Boolean result is not used; callers read the errors gathered on the DTO.
                InternalValidate(CType(batchDTO, POBaseDTOBase), True)
                Return batchDTO.ErrorList
            Catch ex As Exception
                Throw
            End Try
        End Function

        Public Overrides Function DeleteOrderItems(dto As OrderDTO) As OrderDTO
            RegisterInstancesAndReset()
            ' Amend permission is checked before the delete-line validator runs.
            If Not CanAmend() Then
                Throw New Exception("Access denied. Cannot delete purchase order items.")
            End If
            ' The validator is the single instance registered in RegisterInstances.
            Dim orderLineValidator As DeleteLineValidator = InstancesManager.Resolve(Of DeleteLineValidator)("DeleteLineValidator")
            orderLineValidator.Validate(dto)
            Return dto
        End Function

        Public Overrides Function GetAdditionalCharges() As List(Of StockBrowseDTO)
            RegisterInstancesAndReset()
            ' Enumerates every POP additional charge and maps each one to its code and name.
            Return (From charge As POPAdditionalCharge In New POPAdditionalCharges() Select New StockBrowseDTO(charge.Code, charge.Name)).ToList()
        End Function

        Public Overrides Function GetAnalysisCodes(analysisCodeIndex As Integer) As AnalysisCodeDto
            RegisterInstancesAndReset()
            Return PurchaseOrderSDAO.GetAnalysisCodes(analysisCodeIndex)
        End Function

        Public Overrides Function GetConfirmations() As List(Of CodeAndNameDTO)
            RegisterInstancesAndReset()
            ' Builds code and name pairs from the confirmation intent enum, then relabels three
            ' known codes for display; any other code keeps its default name.
            Dim codeAndNameDtos As List(Of CodeAndNameDTO) = CType(PurchaseOrderSDAO, IOrderSDAO).CreateCodeAndNameListFromEnum(Of POPConfirmationIntentEnum)(String.Empty, String.Empty)
            For Each c In codeAndNameDtos
                Select Case c.Code
                    Case "ConfirmOnReceipt"
                        c.Name = "Confirm with Goods Received"
                    Case "Confirm"
                        c.Name = "Confirm as Service/Free Text"
                    Case "NoConfirmation"
                        c.Name = "Confirmation Not Required"
                End Select
            Next

            Return codeAndNameDtos
        End Function

        Public Function GetPurchaseOrdersByDocumentNumbers(dataArgs As OrderDataServiceArgs) As List(Of OrderDTO)
            RegisterInstancesAndReset()
            ' Enquiry permission is checked before the arguments are looked at.
            If Not CanEnquiry() Then
                Throw New Exception("Access denied. Cannot view purchase order.")
            End If
            ' A missing code list returns Nothing rather than an empty list.
            If dataArgs.GetTheseCodes Is Nothing Then
                Return Nothing
            End If
            Return PurchaseOrderSDAO.GetPurchaseOrders(dataArgs)
        End Function

        Public Function GetAccounts() As List(Of SupplierBrowseDTO)
            RegisterInstancesAndReset()
            ' Suppliers come from the supplier SDAO, with False passed as its only argument.
            Return SupplierSDAO.GetSuppliers(False)
        End Function

        Public Overrides Function GetAccountAddresses(name As String) As List(Of DeliveryAddressDTO)
            ' Returns Nothing for any name.
            Return Nothing
        End Function

        ''' <summary>
        ''' RegisterInstancesAndReset runs through CanEnquiry before the SDAO is used.
        ''' </summary>
        Public Overridable Function GetPrintPOPOrder(documentNos As List(Of String)) As List(Of POPPrintOrderItem)
            If Not CanEnquiry() Then
                Throw New Exception("Access denied. Cannot view Purchase return.")
            End If
            Dim result As New List(Of POPPrintOrderItem)

            For Each documentNo As String In documentNos
                Dim ordersOrQuote As POPPrintOrderItem = PurchaseOrderSDAO.FindPrintPOPOrder(documentNo)

                ' The first document number with no printable order throws, and the results
                ' gathered so far are not returned.
                If ordersOrQuote Is Nothing Then
                    Throw New Exception("Invalid order number:" & documentNo)
                End If

                result.Add(ordersOrQuote)
            Next

            Return result
        End Function

        Public Overrides Function CanAdd() As Boolean
            RegisterInstancesAndReset()
            ' Each permission check names the Sage form whose access rights decide the result.
            Return AuthorisationCheck.IsAllowed("Sage.MMS.POP.EnterNewOrderForm")
        End Function

        Public Overrides Function CanAmend() As Boolean
            RegisterInstancesAndReset()
            Return AuthorisationCheck.IsAllowed("Sage.MMS.POP.AmendOrderForm")
        End Function

        Public Overrides Function CanEnquiry() As Boolean
            RegisterInstancesAndReset()
            Return AuthorisationCheck.IsAllowed("Sage.MMS.POP.ViewPurchaseOrderForm")
        End Function

        Public Overrides Function CanBrowse() As Boolean
            RegisterInstancesAndReset()
            Dim allowed As Boolean
            ' Browsing is decided by access to the purchase order desktop list rather than by an
            ' order form.
            allowed = AuthorisationCheck.IsAllowed("Sage.Desktop.Lists.PurchaseOrderDesktopListForm")
            Return allowed
        End Function

        ' Checks if the user is allowed to access the order functionality
        Public Overrides Function NeedAccess() As Boolean
            ' The checks short-circuit in order add, amend, enquiry; browse permission alone does
            ' not grant access.
            Return CanAdd() OrElse CanAmend() OrElse CanEnquiry()
        End Function

        ''' <summary>
        ''' Supplies the per-order text shown by Save, which passes the counter after it has been
        ''' incremented.
        ''' </summary>
        Protected MustOverride Function GetProgressMessage(dto As PurchaseOrderDTOBase, currentRecord As Integer, totalOrders As Integer) As String

        ''' <summary>
        ''' The validator group used by InternalValidate comes from the derived class; its
        ''' FastValidate flag is set before each validation.
        ''' </summary>
        <System.Runtime.Serialization.IgnoreDataMember>
        Public MustOverride ReadOnly Property PurchaseOrderValidatorGroup() As PurchaseOrderValidatorGroup
    End Class
End Namespace
