' Sales order endpoints built on this base class turn batches of order DTOs into Sage SOP order
' objects, validate them, save them, recalculate their prices and serve lookup lists for order
' entry. Derived classes supply the validator group, the progress text and single-order lookup.
' RegisterInstances fills InstancesManager under string keys that the other members later resolve,
' and most public members call RegisterInstancesAndReset first. Save and CalculatePrices run
' InternalValidate first, then work on the Sage objects attached to each DTO, and always finish
' through CleanUp, which discards or disposes those objects and releases their locks.
Imports System.Runtime.Serialization
Imports Prilelia.API.Common.Validation
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Types.Interfaces
Imports Prilelia.Sage200.Finance.Server.OrderProcessing
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Validation.SOP
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Sage.Accounting.SOP
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger
Imports Sage.Accounting.OrderProcessing
Imports Sage.Accounting.Common
Imports Sage.ObjectStore
Imports Sage.Common.Data
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Finance.Server.NominalLedger
Imports Prilelia.Sage200.Finance.Server.Types.Stock
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing
Imports Prilelia.Sage200.Finance.Server.SOP.Customisation
Imports Prilelia.Sage200.Finance.Types

Namespace Prilelia.Sage200.Finance.Server.SOP
    ''' <summary>Provides a base class for the Sales Order business objects contained within MMS Registration and SOP.</summary>
    <System.Runtime.Serialization.DataContract(IsReference:=True)> _
    Public MustInherit Class SalesOrderServerAPIBase
        Inherits OrderServerAPI

        ''' <summary>
        ''' Filled lazily by the SalesOrderSDAO property or replaced through its setter; several
        ''' lookup methods below create their own SalesOrderSDAO instead of using this one.
        ''' </summary>
        Private Property _salesOrderSDAO As ISalesOrderSDAO
        ''' <summary>
        ''' Only read by the two quotation lookups, which copy it onto the QuotationsDataServiceArgs
        ''' they pass on.
        ''' </summary>
        Private _UseConnector As Boolean
        ''' <summary>
        ''' Returned by the overridable OrderTypeDesc property, whose value InternalValidate copies
        ''' onto the batch DTO before validating.
        ''' </summary>
        Private _OrderTypeDesc As String = "Order"

#Region "Instances"
        ''' <summary>
        ''' Gets the instance of a traceable warning validator.
        ''' </summary>
        <IgnoreDataMember()> _
        Public ReadOnly Property TraceableWarningValidator() As TraceableWarningValidator
            Get
                ' Resolved on every read, not cached, so it depends on RegisterInstances having
                ' registered the "TraceableWarningValidator" key; Save reaches it through
                ' CallTraceabilityValidator.
                Return InstancesManager.Resolve(Of TraceableWarningValidator)("TraceableWarningValidator")
            End Get
        End Property

        ''' <summary>
        ''' Gets the validator group.
        ''' </summary>
        <IgnoreDataMember()> _
        Public MustOverride ReadOnly Property SalesOrderValidatorGroup() As SalesOrderValidatorGroupBase

#End Region

#Region "Business Objects"

        ''' <summary>
        ''' Derived classes can override this, and tests or callers can inject an implementation
        ''' through the setter.
        ''' </summary>
        <IgnoreDataMember()> _
        Public Overridable Property SalesOrderSDAO() As ISalesOrderSDAO
            Get
                ' The first read resolves the instance registered under "ISalesOrderSDAO" and
                ' keeps it for the life of this object.
                If _salesOrderSDAO Is Nothing Then
                    _salesOrderSDAO = InstancesManager.Resolve(Of ISalesOrderSDAO)("ISalesOrderSDAO")
                End If
                Return _salesOrderSDAO
            End Get
            Set(ByVal value As ISalesOrderSDAO)
                _salesOrderSDAO = value
            End Set
        End Property

        <IgnoreDataMember()> _
        Public Property UseConnector() As Boolean
            Get
                Return _UseConnector
            End Get
            Set(ByVal value As Boolean)
                _UseConnector = value
            End Set
        End Property

#End Region

#Region "IBusinessEndpoint"

        ''' <summary>
        ''' Calls the base registrations first, then adds this module's SDAOs and validators. The
        ''' string keys must match the Resolve calls elsewhere, such as "TraceableWarningValidator"
        ''' and "SOPDeleteLineValidator". Some entries are ready-made instances; the others are
        ''' InstanceCreator delegates that point at a GetInstance factory. The warehouse provider is
        ''' registered under "DefaultWarehouseProvider", not under its interface name.
        ''' </summary>
        Public Overrides Sub RegisterInstances()
            MyBase.RegisterInstances()
            InstancesManager.Register(Of ISalesOrderSDAO)("ISalesOrderSDAO", New SalesOrderSDAO())
            InstancesManager.Register(Of INominalAccountSDAO)("INominalAccountSDAO", New InstanceCreator(Of INominalAccountSDAO)(AddressOf NominalAccountSDAO.GetInstance))
            InstancesManager.Register(Of StandardLineTypeValidator)("StandardLineTypeValidator", New StandardLineTypeValidator())
            InstancesManager.Register(Of FreeTextLineTypeValidator)("FreeTextLineTypeValidator", New FreeTextLineTypeValidator())
            InstancesManager.Register(Of AdditionalChargeLineTypeValidator)("AdditionalChargeLineTypeValidator", New AdditionalChargeLineTypeValidator())
            InstancesManager.Register(Of CommentLineTypeValidator)("CommentLineTypeValidator", New CommentLineTypeValidator())
            InstancesManager.Register(Of SalesOrderConfirmValidator)("SalesOrderConfirmValidator", New InstanceCreator(Of SalesOrderConfirmValidator)(AddressOf SalesOrderConfirmValidator.GetInstance))
            InstancesManager.Register(Of ProjectAnalysisValidator)("ProjectAnalysisValidator", New ProjectAnalysisValidator())
            InstancesManager.Register(Of DetailsValidatorGroup)("DetailsValidatorGroup", New DetailsValidatorGroup())
            InstancesManager.Register(Of MapOrderItemValidatorGroup)("MapOrderItemValidatorGroup", New MapOrderItemValidatorGroup())
            InstancesManager.Register(Of SalesOrderFinalValidatorGroup)("SalesOrderFinalValidatorGroup", New SalesOrderFinalValidatorGroup())
            InstancesManager.Register(Of DefaultWarehouseValidator)("DefaultWarehouseValidator", New InstanceCreator(Of DefaultWarehouseValidator)(AddressOf DefaultWarehouseValidator.GetInstance))
            InstancesManager.Register(Of IDefaultWarehouseProvider)("DefaultWarehouseProvider", New InstanceCreator(Of IDefaultWarehouseProvider)(AddressOf DefaultWarehouseProvider.GetInstance))
            InstancesManager.Register(Of TraceableWarningValidator)("TraceableWarningValidator", New TraceableWarningValidator())
            InstancesManager.Register(Of SOPDeleteLineValidator)("SOPDeleteLineValidator", New SOPDeleteLineValidator())
        End Sub

#End Region

#Region "ISalesOrderServerAPI"


        ''' <summary>
        ''' Gets project item codes for browse.
        ''' </summary>
        ''' <returns>The list of sales project item codes.</returns>
        Public Overridable Function GetProjectCodesForSOP(ByVal accountNo As String) As List(Of ProjectCodeForBrowse)
            ' Registration and reset must happen before ProjectCodeSDAO is used.
            RegisterInstancesAndReset()
            Return ProjectCodeSDAO.GetProjectCodesForSOP(accountNo)
        End Function

        ''' <summary>
        ''' Gets project items for specified project code with all level.
        ''' </summary>
        ''' <param name="projectCode">Project code identifier.</param>
        ''' <returns>The list of project items.</returns>
        Public Overrides Function GetProjectItems(ByVal projectCode As String) As List(Of ProjectItemForBrowse)
            RegisterInstancesAndReset()
            ' The integration option and the False flag are fixed here, so callers choose only the
            ' project code.
            Return ProjectItemSDAO.GetProjectItems(projectCode, CType(12, Sage.Accounting.ProjectCosting.PCIntegrationOptionTypeEnum), False)
        End Function

        ''' <summary>
        ''' Saves a list of sales objects.
        ''' </summary>
        ''' <param name="batchDTO">The object list.</param>
        ''' <returns>The object list.</returns>
        Public Overrides Function Save(batchDTO As MainBusinessDTO) As MainBusinessDTO

            ' Set when the resequencing step moves at least one line, which triggers an extra Post
            ' of the order.
            Dim needAnUpdate As Boolean
            ' Becomes True only after the transaction commits. The Finally block passes Not
            ' orderSaved as cancelOrder, so any exit before the commit (an early Return or an
            ' exception) discards new orders instead of keeping them.
            Dim orderSaved As Boolean = False
            Try
                ' Uses save mode (validationMode False, so FastValidate is on) with doClean True.
                ' A failed validation has already been cleaned up inside InternalValidate, and a
                ' passing one leaves the Sage objects attached for the save below.
                If InternalValidate(CType(batchDTO, SalesOrderBaseDTOBase), False, True) Then
                    ' One transaction covers the whole batch. Commit is reached only after every
                    ' non-ignored order has been processed, so the batch is persisted as a unit.
                    Using transaction As New PersistentObjectTransaction(RollbackStorageType.InMemory)
                        ' When single Un/Post transaction occurs, we need to update the progress meter.
                        Dim totalOrders As Integer = CType(batchDTO, SalesOrderBaseDTOBase).Children.Count
                        ' Counting starts at 1 and advances only for non-ignored orders, while
                        ' totalOrders includes ignored ones. With three orders of which one is
                        ' ignored, the messages read position 1 and 2 of 3.
                        Dim currentOrder As Integer = 1
                        For Each salesOrder As SalesOrderDTOBase In CType(batchDTO, SalesOrderBaseDTOBase).Children
                            If Not salesOrder.IsIgnored Then
                                Dim order As SOPOrderReturn = salesOrder.SageObject
                                SetProgress(GetProgressMessage(salesOrder, currentOrder, totalOrders))
                                currentOrder += 1 ' increment the current order number by one progress start
                                ' A handler that refuses the save aborts the whole batch. Every
                                ' order is cleaned up with cancel, and the method returns before
                                ' Commit.
                                If Not Me.RaiseSaveStart(salesOrder) Then
                                    CleanUp(CType(batchDTO, SalesOrderBaseDTOBase).Children, True, True)
                                    Return batchDTO
                                End If

                                ' Taken from the Sage order before it is posted, so the DTO
                                ' records whether this save creates the order.
                                salesOrder.IsNew = order.IsNew
                                salesOrder.IsSaved = True

                                ' A status-only change on an existing order just writes the
                                ' header. Every other case must pass the traceability warning
                                ' check first. A failure there returns without committing, and the
                                ' Finally block cancels the batch.
                                If salesOrder.IsStatusChanged AndAlso Not order.IsNew Then
                                    order.Update()
                                Else
                                    If Not CallTraceabilityValidator(salesOrder) Then
                                        orderSaved = False
                                        Return batchDTO
                                    End If
                                End If

                                ' Posts the lines, then the order, then applies any hold or
                                ' release (see InternalSaveSalesItem).
                                InternalSaveSalesItem(order, salesOrder)

                                SaveCustomisedData(salesOrder)

                                ' Read back after posting, so the DTO carries the number held by
                                ' the Sage order. SaveAndGeneratorPO later finds saved orders by
                                ' this number.
                                salesOrder.DocumentNo = order.DocumentNo

                                ' Resequencing runs for normal saves. For status-only changes it
                                ' runs only when the DTO explicitly says the order is not on hold.
                                ' InternalSaveSalesItem sets IsOrderOnHold to True when the
                                ' customer exceeds the credit limit, which skips this step.
                                If Not salesOrder.IsStatusChanged OrElse (salesOrder.IsOrderOnHold.HasValue AndAlso Not salesOrder.IsOrderOnHold.Value) Then

                                    ' The resequence part
                                    For Each lineDTO As SalesOrderItemDTO In salesOrder.Children
                                        If lineDTO.IsDeleted OrElse lineDTO.IsIgnored Then
                                            Continue For
                                        End If

                                        ' Gives the position of the line's Sage object in the
                                        ' order's line collection, or -1 if that object is not in
                                        ' it.
                                        Dim index = order.Lines.IndexOf(lineDTO.SageObject)

                                        ' LineSequenceNumber is 1-based. A line is skipped when it
                                        ' is missing from the order, has no number or a number of
                                        ' 0 or less, or already sits at that position. For
                                        ' example, number 2 at index 1 is skipped, while number 1
                                        ' at index 3 gives Move(3, 0).
                                        If index < 0 OrElse Not lineDTO.LineSequenceNumber.HasValue OrElse lineDTO.LineSequenceNumber.Value <= 0 OrElse lineDTO.LineSequenceNumber.Value - 1 = index Then
                                            Continue For
                                        End If

                                        ' Moves are applied in DTO order, and each move shifts the
                                        ' lines between the two positions. The final order
                                        ' therefore depends on the order of the DTO lines.
                                        order.Lines.Move(index, lineDTO.LineSequenceNumber.Value - 1)
                                        needAnUpdate = True
                                    Next

                                    If needAnUpdate Then
                                        ' Posting again persists the new line positions.
                                        order.Post()
                                    End If

                                End If

                                RaiseSaveEnd(salesOrder)

                            End If
                        Next

                        ' After the commit, every order DTO in the batch is flagged as saved,
                        ' including ignored ones.
                        transaction.Commit()
                        For Each orderDTO As SalesOrderDTOBase In CType(batchDTO, SalesOrderBaseDTOBase).Children
                            orderDTO.IsSaved = True
                        Next
                        orderSaved = True
                    End Using

                    Return batchDTO
                Else
                    Return batchDTO
                End If

            Catch ex As Exception
                ' The exception propagates unchanged, and the Finally block below still cleans up.
                Throw
            Finally

                ' Clean up the DTO and leave the Order unchanged (the SDAO will
                ' discard the order so there is no need to do anything here.
                If batchDTO IsNot Nothing Then
                    ' After a commit, cancelOrder is False, so the Sage objects are only disposed
                    ' and detached. Before a commit they are also reverted and new orders
                    ' discarded. Locks are released in both cases.
                    CleanUp(CType(batchDTO, SalesOrderBaseDTOBase).Children, Not orderSaved, True)
                End If

            End Try
        End Function

        ''' <summary>
        ''' For each standard line, looks for the first plugin object of type CustomerCode and
        ''' writes its customer stock code against the line's Sage object into a separate
        ''' customisation record. This happens only when that table exists, which is checked again
        ''' for each qualifying line. Lines without such a plugin object are skipped.
        ''' </summary>
        Private Sub SaveCustomisedData(salesOrder As SalesOrderDTOBase)
            For Each line As SalesOrderItemDTO In salesOrder.Children
                If line.LineType = LineType.Standard AndAlso line.PluginSageObjects IsNot Nothing AndAlso line.PluginSageObjects.Count <> 0 Then
                    Dim stkCodeSageObject = line.PluginSageObjects.Where(Function(x) TypeOf (x) Is CustomerCode).FirstOrDefault()
                    If stkCodeSageObject Is Nothing Then
                        Continue For
                    End If

                    Dim codeDao = New SOPStandardCustomisationDAO()
                    If codeDao.IsSOPLineCustStkTableExists() Then
                        Dim code = New SOPLineCustStkCode() With {
                            .CustStockCode = stkCodeSageObject.CustomerStockCode,
                            .SOPOrderLine = line.SageObject
                        }
                        code.Update()
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Overridable hook so derived classes can change or bypass the traceability check that
        ''' Save runs before saving a non-status-only change.
        ''' </summary>
        Protected Overridable Function CallTraceabilityValidator(item As SalesOrderDTOBase) As Boolean
            Return Me.TraceableWarningValidator.Validate(item)
        End Function

        ''' <summary>
        ''' Order of steps: post every line, post the order, then apply a hold change if the status
        ''' changed. OnHold is compared case-insensitively. "Y" moves a Live order to OnHold, "N"
        ''' moves an OnHold order back to Live, and any other status is left as it is. Update is
        ''' still called whenever the status is marked as changed.
        ''' </summary>
        Protected Overridable Sub InternalSaveSalesItem(ByVal sopOrder As SOPOrderReturn, salesOrderDto As SalesOrderDTOBase)
            Try
                ' Requires the runtime object to be a SOPOrder; otherwise CType throws an
                ' InvalidCastException.
                SaveLine(CType(sopOrder, SOPOrder))

                CType(sopOrder, SOPOrder).Post(True, True)

                If salesOrderDto.IsStatusChanged Then
                    If salesOrderDto.OnHold.ToUpper = "Y" Then
                        If sopOrder.DocumentStatus = DocumentStatusEnum.EnumDocumentStatusLive Then
                            sopOrder.DocumentStatus = DocumentStatusEnum.EnumDocumentStatusOnHold
                        End If
                    ElseIf salesOrderDto.OnHold.ToUpper = "N" Then
                        If sopOrder.DocumentStatus = DocumentStatusEnum.EnumDocumentStatusOnHold Then
                            sopOrder.DocumentStatus = DocumentStatusEnum.EnumDocumentStatusLive
                        End If
                    End If
                    CType(sopOrder, SOPOrder).Update()
                End If
            Catch ex As Sage.Accounting.Exceptions.CustomerHasExceededCreditLimitException
                salesOrderDto.IsOrderOnHold = True
            End Try
        End Sub

        ''' <summary>
        ''' Posts each line according to its line type. Standard and free-text lines receive the
        ''' ledger's RecordCancelledOrdLines setting. Charge and comment lines post with no
        ''' argument, and any other line type is not posted here.
        ''' </summary>
        Protected Sub SaveLine(ByVal sopOrder As SOPOrderReturn)
            Dim sopSetting As SOPSetting = sopOrder.SOPLedger.Setting
            Try

                For Each line As SOPOrderReturnLine In sopOrder.Lines
                    Select Case line.LineType
                        Case LineTypeEnum.EnumLineTypeStandard
                            CType(line, SOPStandardItemLine).Post(sopSetting.RecordCancelledOrdLines)

                        Case LineTypeEnum.EnumLineTypeCharge
                            CType(line, SOPAdditionalChargeLine).Post()

                        Case LineTypeEnum.EnumLineTypeFreeText
                            CType(line, SOPFreeTextLine).Post(sopSetting.RecordCancelledOrdLines)

                        Case LineTypeEnum.EnumLineTypeComment
                            CType(line, SOPCommentLine).Post()
                    End Select
                Next

            Catch ex As Exception
                Throw
            End Try
        End Sub

        ''' <summary>Cleans up the DTO and the sage object.</summary>
        ''' <param name="salesOrders">The DTO container.</param>
        Public Sub CleanUp(ByVal salesOrders As IEnumerable, cancelOrder As Boolean, disposeLock As Boolean)

            ' Every item must be a SalesOrderDTOBase, or the For Each conversion throws. Save,
            ' InternalValidate and CalculatePrices all clean up through here.
            For Each salesOrder As SalesOrderDTOBase In salesOrders

                CleanUpObject(salesOrder, cancelOrder, disposeLock)
            Next
        End Sub

        ''' <summary>
        ''' Works in two phases. When cancelOrder is set, it removes warning allowances, discards a
        ''' new order, reverts standard lines, disposes plugin objects and disposes the order, and
        ''' any exception in this phase is ignored. It then releases the lock if asked to, disposes
        ''' the order and detaches it from the DTO. A SageObject that is not a SOPOrderReturn is
        ''' left untouched.
        ''' </summary>
        Protected Overridable Sub CleanUpObject(ByVal salesOrder As SalesOrderDTOBase, cancelOrder As Boolean, disposeLock As Boolean)

            'Cleanup the sales DTO and Unlock the sales order record.
            If salesOrder.SageObject IsNot Nothing Then
                Dim order As SOPOrderReturn = TryCast(salesOrder.SageObject, SOPOrderReturn)
                If order IsNot Nothing Then
                    Try
                        If cancelOrder Then
                            ' Removes warning allowances added earlier for this order, such as
                            ' those added by CalculatePricesOnly, so they do not carry over to
                            ' later use of the same object.
                            Sage.Accounting.Application.AllowableWarnings.DeleteAll(salesOrder.SageObject)

                            order.IsDirty = False
                            If order.IsNew Then
                                order.Discard()
                            End If
                            'revert changes for child objects
                            For Each child As SalesOrderItemDTO In salesOrder.Children
                                If child.SageObject IsNot Nothing Then
                                    Sage.Accounting.Application.AllowableWarnings.DeleteAll(child.SageObject)
                                    Dim item As SOPStandardItemLine = TryCast(child.SageObject, SOPStandardItemLine)
                                    If item IsNot Nothing Then
                                        ' The traceable allocation adjustment allowance is removed
                                        ' only if it was granted.
                                        If Sage.Accounting.Application.AllowableWarnings.IsAllowed(item.TraceableAllocationAdjustment, GetType(Sage.Accounting.Exceptions.Ex20581Exception)) Then
                                            Sage.Accounting.Application.AllowableWarnings.Delete(item.TraceableAllocationAdjustment, GetType(Sage.Accounting.Exceptions.Ex20581Exception))
                                        End If
                                        item.IsDirty = False
                                        ' Only standard item lines are reverted and disposed.
                                        ' Other line types only have their warning allowances
                                        ' removed.
                                        item.DiscardChanges()
                                        item.Dispose()
                                    End If
                                End If

                                ' Each disposable plugin object is disposed, and the list is then
                                ' emptied so the DTO holds no stale references.
                                If Not (child.PluginSageObjects Is Nothing OrElse child.PluginSageObjects.Count <= 0) Then

                                    For Each x In child.PluginSageObjects
                                        If Not x Is Nothing AndAlso TypeOf x Is IDisposable Then
                                            CType(x, IDisposable).Dispose()
                                        End If
                                        x = Nothing
                                    Next
                                    child.PluginSageObjects.Clear()
                                End If
                            Next
                            order.Dispose()
                        End If
                    Catch ex As Exception

                    End Try

                    ' Runs whether or not the order was cancelled, so saved orders are also
                    ' disposed and unlocked.
                    If salesOrder.SageObject IsNot Nothing Then
                        Try
                            If disposeLock AndAlso salesOrder.SageActiveLock IsNot Nothing Then
                                ' Every caller in this class passes disposeLock True.
                                CType(salesOrder.SageActiveLock, IDisposable).Dispose()
                            End If
                        Catch ex As Exception
                        End Try

                        order.Dispose()
                        ' Detaching makes a second CleanUp pass skip this DTO at the SageObject
                        ' check above. Save's Finally relies on this after an early abort has
                        ' already cleaned up.
                        salesOrder.SageObject = Nothing
                    End If

                End If
            End If

        End Sub

        ''' <summary>
        ''' Derived classes override this to change the default "Order" description.
        ''' </summary>
        Protected Overridable ReadOnly Property OrderTypeDesc() As String
            Get
                Return _OrderTypeDesc
            End Get
        End Property

        ''' <summary>Handles the validation action but filtering first the objects that are to be validated.</summary>
        Protected Function InternalValidate(ByVal salesOrder As SalesOrderDTOBase, validationMode As Boolean, doClean As Boolean) As Boolean
            ' Starts as False, so if the start event or the validator throws, the Finally block
            ' treats the run as failed.
            Dim result As Boolean
            ' Register instances and reset the context.
            RegisterInstancesAndReset()


            Try
                ' Save mode runs the group's fast validation; explicit validation runs the full
                ' set.
                Me.SalesOrderValidatorGroup.FastValidate = Not validationMode
                ' Raise the event and check the validation mode and if an exception (with not allowed warning) is raised stop the validation
                If Not Me.RaiseValidationStart(salesOrder) Then
                    ' Returning here still runs the Finally block with result False, so the DTO is
                    ' cleaned up when doClean is set.
                    Return False
                End If

                result = Me.SalesOrderValidatorGroup.Validate(salesOrder)

                ' Enable raising this event but do not check the validation
                Me.RaiseValidationEnd(salesOrder)
                Return result

            Finally
                ' validationMode When saving the list is set to false so the DTO will be kept if a warning occurs
                ' In validation the validationMode is set to true so DTO is always disposed.
                If doClean Then
                    ' Clean up when validation failed or this was a validate-only run. Only a
                    ' successful save-mode validation keeps the Sage objects for the caller.
                    If Not result OrElse validationMode Then
                        ' Lock and clean up the DTO and the sage order.
                        CleanUp(salesOrder.Children, True, True)
                    End If
                End If
            End Try
        End Function

        ''' <summary>Validates a single order.</summary>
        Protected Function ValidateSingleItem(ByVal orderDto As SalesOrderDTOBase) As Boolean
            ' Raise the event and check the validation mode and if an exception (with not allowed warning) is raised stop the validation
            If Not Me.RaiseValidationStart(orderDto) Then
                ' A refused start event fails only this order; the batch loop goes on to the next
                ' one.
                Return False
            End If

            Dim result As Boolean
            With SalesOrderValidatorGroup
                ' The validator group is shared across the batch loop, so the message context is
                ' reset for each order to name that order's document number.
                .GroupMessageID = "OrderBaseContext" 'Sage.Accountant resource "Order Base Context"
                .GroupBaseParameters = New String() {orderDto.DocumentNo} 'concat with the object name in message " Sales Order XXX"
                result = .Validate(orderDto)
            End With

            ' Enable raising this event but do not check the validation
            Me.RaiseValidationEnd(orderDto)
            Return result
        End Function

#End Region

#Region "Validate"

        ''' <summary>Lock the objects and validates these.</summary>
        ''' <param name="baseDto">The collection of DTOs to be validated.</param>
        ''' <param name="validationMode">Specifies whether the validation is done using the
        ''' validate method or is used as part of saving the records.</param>
        Protected Function InternalValidate(baseDto As SalesOrderBaseDTOBase, validationMode As Boolean, doClean As Boolean) As Boolean
            ' Starts as True and turns False when any order fails. Every order is still validated,
            ' so the error list covers the whole batch.
            Dim result As Boolean = True
            ' Register instances and reset the context.
            RegisterInstancesAndReset()

            Try
                ' The batch DTO gets the description used by this endpoint type.
                baseDto.OrderTypeDesc = Me.OrderTypeDesc
                Me.SalesOrderValidatorGroup.FastValidate = Not validationMode
                For Each dto In baseDto.Children
                    If Not Me.ValidateSingleItem(dto) Then
                        result = False
                    End If
                Next
                Return result
            Finally
                ' validationMode When saving the list is set to false so the DTO will be kept if a warning occurs
                ' In validation the validationMode is set to true so DTO is always disposed.
                If doClean Then
                    ' Cleanup covers the whole batch. With three orders where only the second
                    ' fails, all three are cleaned up, and Save then returns without saving any of
                    ' them.
                    If Not result OrElse validationMode Then
                        ' Lock and clean up the DTO and the sage order.
                        CleanUp(baseDto.Children, True, True)
                    End If
                End If
            End Try
        End Function

        ''' <summary>
        ''' Saves the batch, then runs Sage back-to-back order generation for each saved order, one
        ''' coordinator per order. It returns False only when the save recorded errors. It relies on
        ''' Save having set DocumentNo on each DTO.
        ''' </summary>
        Public Function SaveAndGeneratorPO(batchDTO As Core.IMainBusinessObject) As Boolean

            ' Save's cleanup detaches and disposes the DTOs' Sage objects, so each order is loaded
            ' again by document number below.
            Dim result = Me.Save(batchDTO)

            If result.HasErrors Then
                Return False
            End If

            For Each dtoSo As SalesOrderDTOBase In CType(batchDTO, SalesOrderBaseDTOBase).Children

                Dim soList As New SOPOrders()
                ' Filters the order collection on the exact document number that Save copied back
                ' to the DTO.
                soList.Query.Filters.Add(New Filter("DocumentNo", dtoSo.DocumentNo))
                soList.Find()

                Dim sopOrder As SOPOrder = soList.First()
                If sopOrder Is Nothing Then
                    Throw New Exception("Invalid order number:" + dtoSo.DocumentNo)
                End If
                Dim sopBackToBack As New SOPBackToBackCoordinator()
                Try

                    ' The order is read fully before being handed to the coordinator.
                    sopOrder.Read()

                    sopBackToBack.SOPOrdersForGeneration.Add(sopOrder)
                    sopBackToBack.GenerateOrders()
                Catch ex As Exception
                    Throw
                End Try

            Next
            Return True
        End Function

        ''' <summary>
        ''' Prefers the Sage object already attached by validation. Otherwise it loads the order by
        ''' document number through the SDAO. An attached object must be a SOPOrder for the cast to
        ''' succeed.
        ''' </summary>
        Public Overridable Function GetSageObjectForCalculatePrices(dto As OrderDTO) As SOPOrderReturn
            Dim result As SOPOrderReturn

            If dto.SageObject IsNot Nothing Then
                result = CType(dto.SageObject, SOPOrder)
            Else
                result = SalesOrderSDAO.FindSalesOrder(dto.DocumentNo)
            End If

            Return result
        End Function

        ''' <summary>
        ''' Overridable so derived order types can confirm differently when prices are calculated.
        ''' </summary>
        Public Overridable Sub ConfirmForCalculatePrices(salesOrder As SOPOrderReturn)
            CType(salesOrder, SOPOrder).Confirm(True, True)
        End Sub

        ''' <summary>Calculates the line prices but without saving the order</summary>
        Public Function CalculatePricesOnly(batchDTO As SalesOrderBaseDTOBase) As SalesOrderBaseDTOBase
            ' For each order, attaches every line's Sage object to the order, allows two warnings,
            ' confirms the order so Sage computes the line values, and copies those values back to
            ' the line DTOs. Nothing is committed here, and CalculatePrices cancels the orders
            ' afterwards.
            For Each so As SalesOrderDTOBase In batchDTO.Children
                Dim sopOrder As SOPOrderReturn

                sopOrder = GetSageObjectForCalculatePrices(so)

                For Each soLine As SalesOrderItemDTO In so.Children
                    Dim line = CType(soLine.SageObject, SOPOrderReturnLine)
                    ' The lines must be in the order's collection so that the confirmation
                    ' computes them.
                    sopOrder.Lines.Add(line)
                Next

                'add the PostAsVOID warning to avoid it when confirm command is executed
                Sage.Accounting.Application.AllowableWarnings.Add(sopOrder, GetType(Sage.Accounting.Exceptions.Ex20235Exception))
                'add the CannotPostAsVoidCreditOrder warning to avoid it when confirm command is executed on Void orders
                Sage.Accounting.Application.AllowableWarnings.Add(sopOrder, GetType(Sage.Accounting.Exceptions.Ex20301Exception))
                ' This is the step where Sage calculates the line values read back below.
                ConfirmForCalculatePrices(sopOrder)

                ''have any calculated amounts needs to be populated back to dto
                For Each soLine As SalesOrderItemDTO In so.Children
                    Dim line = CType(soLine.SageObject, SOPOrderReturnLine)
                    soLine.LineTaxValue = line.LineTaxValue
                    ' Net comes from the line total and gross adds tax. For example, a total of
                    ' 100 with tax of 20 gives net 100 and gross 120.
                    soLine.LineNet = line.LineTotalValue
                    soLine.LineGross = line.LineTotalValue + line.LineTaxValue
                    ' A discount typed as a percentage, such as "10%", is kept as entered. A blank
                    ' or plain value is replaced by the calculated unit discount.
                    soLine.UnitDiscount = If(Not String.IsNullOrWhiteSpace(soLine.UnitDiscount) AndAlso soLine.UnitDiscount.EndsWith("%"), soLine.UnitDiscount, line.UnitDiscountValue)
                    soLine.UnitCost = line.CostPrice
                    soLine.UnitPrice = line.UnitSellingPrice
                    soLine.Unit = line.SellingUnitDescription
                    soLine.SellingPriceUnit = line.PricingUnitDescription
                    soLine.SellingUnitWeight = line.SellingUnitWeight
                Next
            Next

            Return batchDTO
        End Function

        ''' <summary>
        ''' Validates in full mode without cleanup so the Sage objects survive for the calculation,
        ''' computes the prices, and always cleans up with cancel, so no order is left changed.
        ''' </summary>
        Public Overrides Function CalculatePrices(batchDTO As Core.IMainBusinessObject) As Core.IMainBusinessObject
            Try
                RegisterInstancesAndReset()

                ' By default, when validating, any lines which are in the database but
                ' are not in the DTOs will be deleted to bring the database order inline
                ' with the order on screen.  However, as calculating prices only RECALCULATES the
                ' prices, we must not delete any undisplayed lines from the database.
                '
                ' The basket also sends null for undisplayed lines.
                Dim baseDTO As SalesOrderBaseDTOBase = batchDTO
                baseDTO.DeleteAllMissingLines = False

                ' doClean is False so the attached Sage objects are still available to
                ' CalculatePricesOnly; the Finally block cleans up in every case.
                If InternalValidate(baseDTO, True, False) Then
                    baseDTO = CalculatePricesOnly(baseDTO)
                End If
                ' Returns the caller's object, which CalculatePricesOnly has updated in place.
                Return batchDTO
            Catch ex As Exception
                Throw
            Finally
                CleanUp(CType(batchDTO, SalesOrderBaseDTOBase).Children, True, True)
            End Try
        End Function

        ''' <summary>Validates a Sales Order.</summary>
        ''' <param name="batchDTO">A batch of Sales Orders.</param>
        ''' <returns>List of Errors.</returns>
        Public Overrides Function Validate(batchDTO As MainBusinessDTO) As IList(Of ErrorMessageDTO)
            Try

                ' Validate-only mode runs full validation and always cleans up afterwards. The
                ' Boolean result is not used; the caller gets the errors collected on the batch.
                InternalValidate(CType(batchDTO, SalesOrderBaseDTOBase), True, True)
                Return batchDTO.ErrorList

            Catch ex As Exception
                Throw
            End Try

        End Function



        ''' <summary>
        ''' Typed as Object, so the Validate call in DeleteOrderItems is late-bound. An override can
        ''' return any object that has a compatible Validate method.
        ''' </summary>
        Public Overridable ReadOnly Property DeleteValidator() As Object
            Get
                Return InstancesManager.Resolve(Of SOPDeleteLineValidator)("SOPDeleteLineValidator")
            End Get
        End Property


        ''' <summary>
        ''' Requires amend permission. The delete validator's return value is not checked, and the
        ''' same DTO is returned to the caller.
        ''' </summary>
        Public Overrides Function DeleteOrderItems(dto As OrderDTO) As OrderDTO

            RegisterInstancesAndReset()

            If Not CanAmend() Then
                Throw New Exception("Access denied. Cannot delete lines from sales order.")
            End If


            DeleteValidator.Validate(dto)
            Return dto
        End Function

        Public Overrides Function GetAdditionalCharges() As List(Of StockBrowseDTO)
            RegisterInstancesAndReset()

            ' Lists every additional charge defined in Sage, keeping only its code and name.
            Return (From c In CType(New Sage.Accounting.SOP.SOPAdditionalCharges(), IEnumerable) Select CType(c, SOPAdditionalCharge)).Select(Function(c) New StockBrowseDTO(c.Code, c.Name)).ToList()
        End Function

        Public Overrides Function GetAnalysisCodes(analysisCodeIndex As Integer) As AnalysisCodeDto
            RegisterInstancesAndReset()

            ' Uses a fresh SDAO rather than the cached SalesOrderSDAO property.
            Return New SalesOrderSDAO().GetAnalysisCodes(analysisCodeIndex)
        End Function

        Public Overrides Function GetConfirmations() As List(Of CodeAndNameDTO)
            RegisterInstancesAndReset()

            ' Names are generated from the confirmation enum values. Three known codes get display
            ' names below, and any other code keeps its generated name.
            Dim confirmations = New SalesOrderSDAO().CreateCodeAndNameListFromEnum(Of SOPConfirmationIntentEnum)(String.Empty, String.Empty)


            For Each confirmation In confirmations
                Select Case confirmation.Code

                    Case "ConfirmOnDespatch"
                        confirmation.Name = "Confirm With Goods Despatched/Received"
                        Continue For

                    Case "Confirm"
                        confirmation.Name = "Confirm as Service/Free Text"

                        Continue For
                    Case "NoConfirmation"
                        confirmation.Name = "Confirmation Not Required"
                        Continue For

                End Select
            Next

            Return confirmations
        End Function

        Public Overrides Function GetAccountAddresses(customerName As String) As List(Of DeliveryAddressDTO)
            RegisterInstancesAndReset()

            Return New SalesOrderSDAO().GetCustomerAddresses(customerName)
        End Function

        Public Function GetSalesOrdersByDocumentNumbers(dataArgs As OrderDataServiceArgs) As List(Of OrderDTO)
            RegisterInstancesAndReset()

            ' The permission check comes before the argument check, so an unauthorised caller gets
            ' an exception even without codes.
            If Not CanEnquiry() Then
                Throw New Exception("Access denied. Cannot view sales order.")
            End If

            ' Returns Nothing, not an empty list, when no codes are requested.
            If dataArgs.GetTheseCodes Is Nothing Then
                Return Nothing
            End If

            Return New SalesOrderSDAO().GetSalesOrders(dataArgs)
        End Function

        Public Function GetAccounts() As List(Of CustomerBrowseDTO)
            RegisterInstancesAndReset()

            Return CustomerSDAO.GetCustomers(False)
        End Function

        ''' <summary>
        ''' Returns layout names for one document type, excluding two specific layout versions.
        ''' Unlike most members, it does no registration reset and no permission check.
        ''' </summary>
        Public Function GetPrintLayouts(documentType As DocumentTypeEnum) As List(Of String)
            Dim result = New List(Of String)
            Dim layouts = New SYSDocumentLayoutVersions()
            layouts.Query.Filters.Add(New Filter("SYSDocumentTypeID", FilterOperator.Equal, documentType))

            layouts.Query.Filters.Add(New Filter("SYSDocumentLayoutVersion", FilterOperator.NotEqual, 3066))
            layouts.Query.Filters.Add(New Filter("SYSDocumentLayoutVersion", FilterOperator.NotEqual, 3067))

            For Each layout As SYSDocumentLayoutVersion In layouts
                result.Add(layout.Name)
            Next

            Return result
        End Function

        ''' <summary>
        ''' Derived classes must override this for GetOrders to work; the base implementation always
        ''' throws.
        ''' </summary>
        Protected Overridable Function GetOrder(documentNo As String) As SOPOrderReturn
            Throw New NotImplementedException("GetOrder")
        End Function

        ''' <summary>
        ''' All or nothing: a single missing number throws, so no partial list is returned. For
        ''' example, with ["A", "B"] where "B" is missing, the call throws after loading "A".
        ''' </summary>
        Public Function GetOrders(documentNos As List(Of String)) As List(Of SOPOrderReturn)
            RegisterInstancesAndReset()

            If Not CanEnquiry() Then
                Throw New Exception("Access denied. Cannot view order.")
            End If

            Dim result As New List(Of SOPOrderReturn)
            For Each item As String In documentNos
                Dim order As SOPOrderReturn = GetOrder(item)
                If order Is Nothing Then
                    Throw New Exception("Invalid number:" + item)
                End If
                result.Add(order)
            Next

            Return result
        End Function

        Public Function GetQuotationsByDocumentNumbers(dataArgs As OrderDataServiceArgs) As List(Of OrderDTO)
            RegisterInstancesAndReset()

            ' Here the empty-argument check comes before the permission check, so a request
            ' without codes returns Nothing for any caller.
            If dataArgs.GetTheseCodes Is Nothing Then
                Return Nothing
            End If

            Dim quotationsDataServiceArgs = TryCast(dataArgs, QuotationsDataServiceArgs)
            If Not CanEnquireQuotations() Then
                Throw New Exception("Access denied. Cannot view quotations.")
            End If
            ' The connector flag is passed on to the quotation lookup through the arguments
            ' object.
            quotationsDataServiceArgs.UseConnector = Me.UseConnector

            Return New SalesQuotationSDAO().GetSalesQuotes(dataArgs, False)
        End Function

        Public Function GetQuotationsAsSalesOrdersByDocumentNumbers(dataArgs As OrderDataServiceArgs) As List(Of OrderDTO)
            RegisterInstancesAndReset()

            If dataArgs.GetTheseCodes Is Nothing Then
                Return Nothing
            End If

            Dim quotationsDataServiceArgs = TryCast(dataArgs, QuotationsDataServiceArgs)
            If Not CanEnquireQuotations() Then
                Throw New Exception("Access denied. Cannot view quotations.")
            End If
            quotationsDataServiceArgs.UseConnector = Me.UseConnector

            ' Differs from GetQuotationsByDocumentNumbers only in passing True as the second
            ' argument to GetSalesQuotes.
            Return New SalesQuotationSDAO().GetSalesQuotes(dataArgs, True)
        End Function


        ''' <summary>
        ''' Resets registrations again, then asks the authorisation check for the quotation-view
        ''' permission key.
        ''' </summary>
        Private Function CanEnquireQuotations() As Boolean
            RegisterInstancesAndReset()
            Return AuthorisationCheck.IsAllowed("Sage.MMS.SOP.ViewQuotationForm")
        End Function

#End Region

        ''' <summary>
        ''' Receives the 1-based position of the order being saved and a total that also counts
        ''' ignored orders.
        ''' </summary>
        Protected MustOverride Function GetProgressMessage(dto As SalesOrderDTOBase, currentRecord As Integer, totalOrders As Integer) As String

    End Class


End Namespace
