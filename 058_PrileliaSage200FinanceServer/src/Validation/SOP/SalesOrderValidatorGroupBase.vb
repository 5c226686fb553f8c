' Runs the ordered validation pipeline for one sales order: line types are set, the ignore check
' runs, and an ignored order stops there. An order that is not ignored goes through the batch
' validator, then header analysis codes, item mapping, per-line details and analysis codes, then a
' hook for subclasses and, under fast validation, a final group. Every collaborator is resolved
' lazily by name from the instances manager, cached in a field, and exposed through an overridable
' property so subclasses can substitute their own. Only the batch validator must be supplied by a
' subclass.
Imports Prilelia.DTO
Imports Prilelia.Sage200.Server
Imports Sage.Accounting.SOP
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Validation.Order

Namespace Prilelia.Sage200.Finance.Server.Validation.SOP
    Public MustInherit Class SalesOrderValidatorGroupBase
        Inherits Global.Prilelia.Sage200.Server.Validation.DTOValidatorGroup

#Region "Properties"
        Private _detailsValidatorGroup As DetailsValidatorGroup
        Public Overridable ReadOnly Property SalesOrderDetailsValidator As DetailsValidatorGroup
            Get
                If _detailsValidatorGroup Is Nothing Then
                    _detailsValidatorGroup = InstancesManager.Resolve(Of DetailsValidatorGroup)("DetailsValidatorGroup")
                End If
                Return _detailsValidatorGroup
            End Get
        End Property
        Private _lineTypeSetterValidator As Order.LineTypeSetterValidator
        Public Overridable ReadOnly Property LineTypeSetterValidator As Order.LineTypeSetterValidator
            Get
                If _lineTypeSetterValidator Is Nothing Then
                    _lineTypeSetterValidator = InstancesManager.Resolve(Of Order.LineTypeSetterValidator)("LineTypeSetterValidator")
                End If
                Return _lineTypeSetterValidator
            End Get
        End Property
        Private _orderIgnoreValidator As Order.OrderIgnoreValidator
        Public Overridable ReadOnly Property OrderIgnoreValidator As Order.OrderIgnoreValidator
            Get
                If _orderIgnoreValidator Is Nothing Then
                    _orderIgnoreValidator = InstancesManager.Resolve(Of Order.OrderIgnoreValidator)("OrderIgnoreValidator")
                End If
                Return _orderIgnoreValidator
            End Get
        End Property
        Private _analysisValidator As Server.OrderProcessing.AnalysisCodeValidator
        Public Overridable ReadOnly Property AnalysisValidator As Server.OrderProcessing.AnalysisCodeValidator
            Get
                If _analysisValidator Is Nothing Then
                    _analysisValidator = InstancesManager.Resolve(Of Server.OrderProcessing.AnalysisCodeValidator)("AnalysisCodeValidator")
                End If
                Return _analysisValidator
            End Get
        End Property
        Private _mapOrderItemValidatorGroup As MapOrderItemValidatorGroup
        Public Overridable ReadOnly Property MapOrderItemValidator As MapOrderItemValidatorGroup
            Get
                If _mapOrderItemValidatorGroup Is Nothing Then
                    _mapOrderItemValidatorGroup = InstancesManager.Resolve(Of MapOrderItemValidatorGroup)("MapOrderItemValidatorGroup")
                End If
                Return _mapOrderItemValidatorGroup
            End Get
        End Property
        ''' <summary>
        ''' Abstract because each concrete group supplies its own batch validator, which runs before
        ''' anything reads the order's Sage object.
        ''' </summary>
        Public MustOverride ReadOnly Property SalesOrderBatchValidator As SalesOrderBatchValidatorGroupBase
        Private _salesOrderFinalValidatorGroup As SalesOrderFinalValidatorGroup
        Public Overridable ReadOnly Property SalesOrderFinalValidator As SalesOrderFinalValidatorGroup
            Get
                If _salesOrderFinalValidatorGroup Is Nothing Then
                    _salesOrderFinalValidatorGroup = InstancesManager.Resolve(Of SalesOrderFinalValidatorGroup)("SalesOrderFinalValidatorGroup")
                End If
                Return _salesOrderFinalValidatorGroup
            End Get
        End Property
#End Region
        ''' <summary>
        ''' Failures accumulate in result, so most checks still run after an earlier one fails; the
        ''' early returns are the ignored order, a batch failure and the points noted below.
        ''' </summary>
        Protected Overrides Function InternalValidate(ByVal objectToValdate As DTO.Base.BusinessDTO) As Boolean
            Dim result = True
            Dim salesOrder = CType(objectToValdate, SalesOrderDTOBase)
            SetProgress($"Validating sales order for an account {salesOrder.Account}")
            If Not LineTypeSetterValidator.Validate(salesOrder) Then
                result = False
            End If
            If Not OrderIgnoreValidator.Validate(salesOrder) Then
                result = False
            End If
            ' Returns only after both the line type and ignore checks have run, so an ignored
            ' order still reports their outcome but skips every later step.
            If salesOrder.IsIgnored Then
                Return result
            End If
            ' A batch failure returns at once, so analysis, mapping and line checks never see an
            ' order the batch stage rejected.
            If Not SalesOrderBatchValidator.Validate(salesOrder) Then
                result = False
                Return result
            Else
                ' Loads both amend flags from the SOP ledger settings of the order's Sage object
                ' whenever the header flag has no value yet or the detail flag already has one.
                ' The flags live on the cached analysis validator, so they carry over to later
                ' calls on this group.
                If Not AnalysisValidator.AmendHeaderAnalysisCodes.HasValue OrElse AnalysisValidator.AmendDetailAnalysisCodes.HasValue Then
                    AnalysisValidator.AmendHeaderAnalysisCodes = CType(salesOrder.SageObject, Sage.Accounting.SOP.SOPOrderReturn).SOPLedger.Setting.AmendHeaderAnalysisCodes
                    AnalysisValidator.AmendDetailAnalysisCodes = CType(salesOrder.SageObject, Sage.Accounting.SOP.SOPOrderReturn).SOPLedger.Setting.AmendAnalysisCodes
                End If
                If Not AnalysisValidator.Validate(salesOrder) Then
                    result = False
                End If
                ' Header-only orders skip item mapping and all per-line checks but still reach the
                ' hook and the final stage.
                If Not salesOrder.IsHeaderOnly Then
                    If Not MapOrderItemValidator.Validate(salesOrder) Then
                        result = False
                        If FastValidate Then Return result
                    End If
                    ' Line checks are skipped whenever any earlier step failed, including the line
                    ' type and ignore checks, whether or not FastValidate is set.
                    If Not result Then Return result
                    ' Each line runs both the details group and the analysis validator, and a
                    ' failing line does not stop the loop.
                    For Each line As SalesOrderItemDTO In salesOrder.Children
                        If Not SalesOrderDetailsValidator.Validate(line) Then
                            result = False
                        End If
                        If Not AnalysisValidator.Validate(line) Then
                            result = False
                        End If
                    Next
                End If
                If Not BeforeFinalValidation(salesOrder) Then result = False
                ' With FastValidate set, the final group runs only when every earlier check
                ' passed; without it, the final group is not called here.
                If FastValidate AndAlso Not result Then Return result
                If FastValidate AndAlso result Then result = FinalValidation(salesOrder)
                Return result
            End If
        End Function
        ''' <summary>
        ''' Returns True when at least one of the twenty analysis code fields is not Nothing, so an
        ''' empty string counts as a value.
        ''' </summary>
        Private Function IsAnyAnalysisCode(ByVal line As SalesOrderItemDTO) As Boolean
            If line.AnalysisCodesDTO.AnalysisCode1 IsNot Nothing OrElse
               line.AnalysisCodesDTO.AnalysisCode2 IsNot Nothing OrElse
               line.AnalysisCodesDTO.AnalysisCode3 IsNot Nothing OrElse
               line.AnalysisCodesDTO.AnalysisCode4 IsNot Nothing OrElse
               line.AnalysisCodesDTO.AnalysisCode5 IsNot Nothing OrElse
               line.AnalysisCodesDTO.AnalysisCode6 IsNot Nothing OrElse
               line.AnalysisCodesDTO.AnalysisCode7 IsNot Nothing OrElse
               line.AnalysisCodesDTO.AnalysisCode8 IsNot Nothing OrElse
               line.AnalysisCodesDTO.AnalysisCode9 IsNot Nothing OrElse
               line.AnalysisCodesDTO.AnalysisCode10 IsNot Nothing OrElse
               line.AnalysisCodesDTO.AnalysisCode11 IsNot Nothing OrElse
               line.AnalysisCodesDTO.AnalysisCode12 IsNot Nothing OrElse
               line.AnalysisCodesDTO.AnalysisCode13 IsNot Nothing OrElse
               line.AnalysisCodesDTO.AnalysisCode14 IsNot Nothing OrElse
               line.AnalysisCodesDTO.AnalysisCode15 IsNot Nothing OrElse
               line.AnalysisCodesDTO.AnalysisCode16 IsNot Nothing OrElse
               line.AnalysisCodesDTO.AnalysisCode17 IsNot Nothing OrElse
               line.AnalysisCodesDTO.AnalysisCode18 IsNot Nothing OrElse
               line.AnalysisCodesDTO.AnalysisCode19 IsNot Nothing OrElse
               line.AnalysisCodesDTO.AnalysisCode20 IsNot Nothing Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Hook for subclasses that runs after the line checks and before the final stage;
        ''' returning False fails the order.
        ''' </summary>
        Protected Overridable Function BeforeFinalValidation(ByVal objectToValidate As SalesOrderDTOBase) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Overridable so a subclass can replace the final stage; by default it delegates to the
        ''' lazily resolved final validator group.
        ''' </summary>
        Protected Overridable Function FinalValidation(ByVal objectToValidate As SalesOrderDTOBase) As Boolean
            Return SalesOrderFinalValidator.Validate(objectToValidate)

        End Function

        ''' <summary>
        ''' Returns Nothing because this group does its work through InternalValidate and the named
        ''' properties rather than through a validator list.
        ''' </summary>
        Protected Overrides ReadOnly Property Validators As List(Of API.Common.Validation.IDTOValidator)
            Get
                Return Nothing
            End Get
        End Property
    End Class
End Namespace
