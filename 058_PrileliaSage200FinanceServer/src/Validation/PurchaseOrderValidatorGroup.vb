' Validates a batch of purchase orders, one child order at a time, in a fixed order of steps. Each
' order first has its line types set and its ignore state checked, and ignored orders go no
' further. Other orders pass through the batch validator, then analysis codes, item mapping and
' the required-detail check of every line. If anything has failed by then, in this order or an
' earlier one, the whole run stops; otherwise each line goes through detail and analysis
' validation, and in fast mode the order ends with the final validator. The child validators are
' created or resolved on first use and can be replaced through their setters.
Imports Prilelia.API.Common.Validation
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.OrderProcessing
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header
Imports Prilelia.Sage200.Finance.Server.Validation.Order
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Server.Validation
Imports Sage.Accounting.PersistentObjects
Imports Sage.Accounting.Setups
Imports Sage.ObjectStore

Namespace Prilelia.Sage200.Finance.Server.Validation
    Public MustInherit Class PurchaseOrderValidatorGroup
        Inherits Prilelia.Sage200.Server.Validation.DTOValidatorGroup
        Private _purchaseOrderRequiredDetailValidator As RequiredDetailValidatorGroup
        Private _purchaseOrderDetailsValidator As DetailsValidatorGroup
        Private _analysisValidator As AnalysisCodeValidator
        Private _purchaseOrderFinalValidator As PurchaseOrderFinalValidatorGroup
        Private _lineTypeSetterValidator As LineTypeSetterValidator
        Private _orderIgnoreValidator As OrderIgnoreValidator

        ''' <summary>
        ''' Subclasses supply the batch and item-mapping validators; both are dereferenced without a
        ''' Nothing check for every order that reaches them.
        ''' </summary>
        Public MustOverride Property PurchaseOrderBatchValidator As PurchaseOrderBatchValidatorGroup
        Public MustOverride ReadOnly Property MapOrderItemValidator As MapOrderItemValidatorGroup


        ''' <summary>
        ''' Created with New on first read unless an instance was assigned beforehand; the details
        ''' and final groups work the same way.
        ''' </summary>
        Public Property PurchaseOrderRequiredDetailValidator As RequiredDetailValidatorGroup
            Get
                If _purchaseOrderRequiredDetailValidator Is Nothing Then _purchaseOrderRequiredDetailValidator = New RequiredDetailValidatorGroup
                Return _purchaseOrderRequiredDetailValidator
            End Get
            Set(ByVal value As RequiredDetailValidatorGroup)
                _purchaseOrderRequiredDetailValidator = value
            End Set
        End Property


        Public Property PurchaseOrderDetailsValidator As DetailsValidatorGroup
            Get
                If _purchaseOrderDetailsValidator Is Nothing Then _purchaseOrderDetailsValidator = New DetailsValidatorGroup
                Return _purchaseOrderDetailsValidator
            End Get
            Set(ByVal value As DetailsValidatorGroup)
                _purchaseOrderDetailsValidator = value
            End Set
        End Property

        Public Property AnalysisValidator As AnalysisCodeValidator
            Get
                ' Resolved by name through InstancesManager on first read, unless a value was set
                ' first.
                If _analysisValidator Is Nothing Then _analysisValidator = InstancesManager.Resolve(Of AnalysisCodeValidator)("AnalysisCodeValidator")
                Return _analysisValidator
            End Get
            Set(ByVal value As AnalysisCodeValidator)
                _analysisValidator = value
            End Set
        End Property

        Public Property PurchaseOrderFinalValidator As PurchaseOrderFinalValidatorGroup
            Get
                If _purchaseOrderFinalValidator Is Nothing Then _purchaseOrderFinalValidator = New PurchaseOrderFinalValidatorGroup
                Return _purchaseOrderFinalValidator
            End Get
            Set(ByVal value As PurchaseOrderFinalValidatorGroup)
                _purchaseOrderFinalValidator = value
            End Set
        End Property


        Public ReadOnly Property LineTypeSetterValidator As LineTypeSetterValidator
            Get
                If _lineTypeSetterValidator Is Nothing Then _lineTypeSetterValidator = InstancesManager.Resolve(Of LineTypeSetterValidator)("LineTypeSetterValidator")
                Return _lineTypeSetterValidator
            End Get
        End Property

        Public ReadOnly Property OrderIgnoreValidator As OrderIgnoreValidator
            Get
                If _orderIgnoreValidator Is Nothing Then _orderIgnoreValidator = InstancesManager.Resolve(Of OrderIgnoreValidator)("OrderIgnoreValidator")
                Return _orderIgnoreValidator
            End Get
        End Property

        Protected Overrides Function InternalValidate(objectToValdate As BusinessDTO) As Boolean
            Dim valid As Boolean = True
            ' counter only advances for orders that get past batch validation without being
            ' skipped, so an ignored first order leaves the next one shown as 1 of total.
            Dim counter As Integer = 1
            Dim total As Integer = objectToValdate.Children.Count
            Dim progMessageFormat As String = "Validating purchase order for an account {0} ({1}/{2})"

            ' Only these five groups receive the fast-validate flag; the line-type, ignore and
            ' analysis validators are used as resolved.
            PurchaseOrderBatchValidator.FastValidate = Me.FastValidate
            MapOrderItemValidator.FastValidate = Me.FastValidate
            PurchaseOrderRequiredDetailValidator.FastValidate = Me.FastValidate
            PurchaseOrderDetailsValidator.FastValidate = Me.FastValidate
            PurchaseOrderFinalValidator.FastValidate = Me.FastValidate

            For Each order As PurchaseOrderDTOBase In objectToValdate.Children
                SetProgress(String.Format(progMessageFormat, order.Account, counter, total))

                ' Both checks run even if the first fails, and their failures count even for an
                ' order that is then ignored.
                If Not LineTypeSetterValidator.Validate(order) Then
                    valid = False
                End If

                If Not OrderIgnoreValidator.Validate(order) Then
                    valid = False
                End If

                If order.IsIgnored Then Continue For

                If Not PurchaseOrderBatchValidator.Validate(order) Then
                    valid = False
                Else
                    ' The analysis flags are read from the POP ledger setting of the first order
                    ' that reaches here while either flag is unset, and are then reused for later
                    ' orders.
                    If AnalysisValidator.AmendHeaderAnalysisCodes Is Nothing OrElse AnalysisValidator.AmendDetailAnalysisCodes Is Nothing Then
                        AnalysisValidator.AmendHeaderAnalysisCodes = DirectCast(order.SageObject, Sage.Accounting.POP.POPOrderReturn).POPLedger.Setting.AmendHeaderAnalysisCodes
                        AnalysisValidator.AmendDetailAnalysisCodes = DirectCast(order.SageObject, Sage.Accounting.POP.POPOrderReturn).POPLedger.Setting.AmendAnalysisCodes
                    End If

                    If Not AnalysisValidator.Validate(order) Then
                        valid = False
                    End If

                    ' An order whose status change put it on hold skips item mapping and all line
                    ' checks.
                    If order.IsStatusChanged AndAlso order.IsOrderOnHold Then Continue For

                    If Not MapOrderItemValidator.Validate(order) Then
                        valid = False
                        ' In fast mode a mapping failure skips this order's lines; otherwise the
                        ' lines are still checked.
                        If Me.FastValidate Then Continue For
                    End If

                    Dim detailCounter As Integer = 1
                    Dim detailTotal As Integer = order.Children.Count
                    For Each detail As PurchaseOrderDetailDTO In order.Children
                        SetProgress(String.Format(progMessageFormat & ". Validating line {3}\{4}", order.Account, counter, total, detailCounter, detailTotal))
                        detailCounter += 1
                        If Not PurchaseOrderRequiredDetailValidator.Validate(detail) Then
                            valid = False
                        End If
                    Next

                    counter += 1

                    ' valid accumulates over all orders so far, so any earlier failure, or a
                    ' failed required-detail check here, returns False before this order's lines
                    ' are fully validated and leaves later orders unvalidated.
                    If Not valid Then Return valid

                    ' Every line gets both checks, even after one of them has failed.
                    For Each detail As PurchaseOrderDetailDTO In order.Children
                        If Not PurchaseOrderDetailsValidator.Validate(detail) Then
                            valid = False
                        End If

                        If Not AnalysisValidator.Validate(detail) Then
                            valid = False
                        End If
                    Next

                    If Me.FastValidate Then
                        If Not valid Then Return valid
                        ' valid is True at this point, so it simply becomes the final validator's
                        ' result; outside fast mode the final validator is not run.
                        valid = PurchaseOrderFinalValidator.Validate(order)
                    End If

                End If
            Next

            Return valid
        End Function

        ''' <summary>
        ''' This group's InternalValidate calls its validators directly rather than through this
        ''' list.
        ''' </summary>
        Protected Overrides ReadOnly Property Validators As System.Collections.Generic.List(Of API.Common.Validation.IDTOValidator)
            Get
                Return Nothing
            End Get
        End Property

    End Class
End Namespace
