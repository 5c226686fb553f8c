' Validates a sales order DTO against its Sage SOPOrderReturn by binding each DTO line to a Sage
' line object. For a new order, every DTO line gets a freshly created Sage line. For an existing
' order, DTO line numbers beyond the Sage line count must first be consecutive. Each Sage line is
' then matched by its 1-based position to a DTO LineNumber and its type is checked; when no DTO
' line matches, the line is kept or queued for deletion, depending on the user's warning choice.
' DTO lines that are neither matched nor deleted then get new Sage lines.
Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Finance.Server.SOP
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.DTO.Base
Imports Sage.Accounting.SOP
Imports Sage.Accounting.Exceptions
Imports Sage.Accounting.OrderProcessing
Imports Sage.Accounting.Application
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Sage.ObjectStore
Imports Prilelia.Sage200.Server
Namespace Prilelia.Sage200.Finance.Server.Validation.SOP
Public Class DetailLineMappingValidator
    Inherits Global.Prilelia.Sage200.Server.Validation.DTOWarningValidator(Of SalesOrderDTO)

    Private _salesOrderSDAO As ISalesOrderSDAO
    Public Property SalesOrderSDAO As ISalesOrderSDAO
        Get
            ' Resolved only when nothing has been assigned, so a value set through the setter is
            ' kept.
            If _salesOrderSDAO Is Nothing Then
                _salesOrderSDAO = InstancesManager.Resolve(Of ISalesOrderSDAO)("ISalesOrderSDAO")
            End If
            Return _salesOrderSDAO
        End Get
        Set
            _salesOrderSDAO = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the order being validated so that OnWarningIgnored, which receives only the chosen
    ''' option, can set DeleteAllMissingLines on it.
    ''' </summary>
    Private _orderDto As SalesOrderDTO

    Protected Overrides Function InternalValidate(objectToValidate As SalesOrderDTO) As Boolean

        ' SageObject must already be a SOPOrderReturn; any other type makes DirectCast throw
        ' InvalidCastException.
        Dim order As SOPOrderReturn = DirectCast(objectToValidate.SageObject, SOPOrderReturn)
        Dim success As Boolean = True

        MessageParameters = New List(Of String)

        ' A new order has no existing lines to match, so validation succeeds without the sequence
        ' or type checks.
        If order.IsNewOrder Then

            For index As Integer = 0 To objectToValidate.SalesOrderItemList.Count - 1

                Dim dtoLine As SalesOrderItemDTO = objectToValidate.SalesOrderItemList(index)

                ' CreateSOPLine returns Nothing for an unrecognised LineType, so such a line is
                ' marked new with no Sage object.
                dtoLine.SageObject = CreateSOPLine(dtoLine, order)
                dtoLine.IsNew = True

            Next

            Return True
        End If

        If Not CheckOrderLinesAreInSequence(order, objectToValidate) Then
            AddMessage("LineNumbersNotInSequence")
            Return False
        End If

        Dim sageLineCount As Integer = order.Lines.Count
        _orderDto = objectToValidate
        For index As Integer = 1 To order.Lines.Count

            Dim sopOrderReturnLine As SOPOrderReturnLine = order.Lines(index - 1)
            If Not MapSageLineWithDTO(index, sageLineCount, sopOrderReturnLine, objectToValidate) Then
                success = False

            End If

        Next

        ' Matched lines were flagged IsDirty and missing-line placeholders IsDeleted during
        ' mapping, so only unmatched new DTO lines reach CreateSOPLine here.
        For Each dtoLine As SalesOrderItemDTO In objectToValidate.SalesOrderItemList

            'deleted and dirty lines are not updated with Sage objects.
            'Dirty lines already have sage objects managed by the validator
            If dtoLine.IsDeleted OrElse dtoLine.IsDirty Then
                Continue For
            End If

            dtoLine.SageObject = CreateSOPLine(dtoLine, order)
            dtoLine.IsNew = True
        Next

        Return success
    End Function

    Private Function CheckOrderLinesAreInSequence(order As SOPOrderReturn, dto As SalesOrderDTO) As Boolean
        Dim lineList As SalesOrderItemList = dto.SalesOrderItemList
        ' Lines without a number are ignored. With 3 Sage lines and DTO numbers {2,4,5,7}, the
        ' sorted list drops 2 (≤ 3) and leaves {4,5,7}.
        Dim newLineNumbers As IEnumerable(Of Integer) = (From l In lineList Where l.LineNumber.HasValue Order By l.LineNumber.Value Select l.LineNumber.Value).SkipWhile(Function(n) n <= order.Lines.Count)
        If newLineNumbers.Count > 0 Then
            ' Each number is paired with its successor: {4,5,7} fails at 5→7, and a duplicate such
            ' as {4,4} also fails. A single new number gives no pairs, so All returns True. The
            ' first new number need not be count+1, so {6,7} passes for 3 Sage lines.
            Return newLineNumbers.Zip(newLineNumbers.Skip(1), Function(a, b) a + 1 = b).All(Function(x) x)
        End If
        Return True
    End Function
    Private Function CreateSOPLine(salesOrderItemDTO As SalesOrderItemDTO, sopOrder As SOPOrderReturn) As SOPOrderReturnLine

        Dim sopline As SOPOrderReturnLine

        ' Any other LineType falls to Case Else and produces no Sage line.
        Select Case salesOrderItemDTO.LineType

            Case LineType.StatndardItem
                Dim sopStandardItemLine = New SOPStandardItemLine
                sopStandardItemLine.SOPOrderReturn = sopOrder
                sopline = sopStandardItemLine

            Case LineType.AdditionalCharge
                Dim sopLineNET = New SOPAdditionalChargeLine
                sopLineNET.SOPOrderReturn = sopOrder
                sopline = sopLineNET

            Case LineType.FreeText
                Dim sopLineNET = New SOPFreeTextLine
                sopLineNET.SOPOrderReturn = sopOrder
                sopline = sopLineNET

            Case LineType.Comment
                Dim sopLineNET = New SOPCommentLine
                sopLineNET.SOPOrderReturn = sopOrder
                sopline = sopLineNET
            Case Else
                sopline = Nothing
        End Select

        Return sopline
    End Function

    Private Function MapSageLineWithDTO(currentIndex As Integer, totalLinesInSage As Integer,
                                        sopOrderReturnLine As SOPOrderReturnLine, salesOrderDTO As SalesOrderDTO) As Boolean

        ' The first DTO line whose number equals this position is taken; later DTO lines with the
        ' same number are not examined.
        For Each salesOrderItemDTO As SalesOrderItemDTO In salesOrderDTO.SalesOrderItemList

            If (salesOrderItemDTO.LineNumber.HasValue AndAlso salesOrderItemDTO.LineNumber.Value = currentIndex) Then

                ' A LineType not listed here is accepted without a type check.
                Select Case salesOrderItemDTO.LineType
                    Case LineType.AdditionalCharge
                        If sopOrderReturnLine.LineType <> LineTypeEnum.EnumLineTypeCharge Then
                            AddMessage(String.Format("Expected line type at {0} should be '{1}'", currentIndex, "Additional Charge"))
                            Return False
                        End If

                    Case LineType.Comment
                        If sopOrderReturnLine.LineType <> LineTypeEnum.EnumLineTypeComment Then
                            AddMessage(String.Format("Expected line type at {0} should be '{1}'", currentIndex, "Comment"))
                            Return False
                        End If
                    Case LineType.FreeText
                        If sopOrderReturnLine.LineType <> LineTypeEnum.EnumLineTypeFreeText Then
                            AddMessage(String.Format("Expected line type at {0} should be '{1}'", currentIndex, "Free Text"))
                            Return False
                        End If
                    Case LineType.StatndardItem
                        If sopOrderReturnLine.LineType <> LineTypeEnum.EnumLineTypeStandard Then
                            AddMessage(String.Format("Expected line type at {0} should be '{1}'", currentIndex, "Standard"))
                            Return False
                        End If
                End Select
                AllowableWarnings.Add(sopOrderReturnLine, GetType(PriceAndDiscountHaveManualValuesException))

                salesOrderItemDTO.SageObject = sopOrderReturnLine
                ' IsDirty makes InternalValidate skip this line when it creates new Sage lines.
                salesOrderItemDTO.IsDirty = True
                Return True
            End If

        Next

        ' No DTO line matches this position. The user is prompted only when DeleteNonExistingLine
        ' is unset or True and Delete All has not yet been chosen, so after Delete All the
        ' remaining missing lines are not prompted.
        If (Not salesOrderDTO.DeleteNonExistingLine.HasValue OrElse salesOrderDTO.DeleteNonExistingLine.Value) AndAlso Not salesOrderDTO.SalesOrderBaseDTO.DeleteAllMissingLines Then

            Dim options As List(Of WarningOption) = DefaultOptionsWithIgnoreAll("Ignore All", "Delete")

            ' Delete All is inserted at index 1 of the default options; choosing it is handled in
            ' OnWarningIgnored.
            options.Insert(1, New WarningOption With {.Id = "DeleteAll", .OverrideText = "Delete All"})

            If IgnoreWarning(salesOrderDTO, "OrderMissingLines", {salesOrderDTO.DocumentNo}, options) Then
                If Not salesOrderDTO.SalesOrderBaseDTO.IgnoreAllWarnings Then
                    salesOrderDTO.DeleteNonExistingLine = True
                End If
            Else
                ' Not ignoring the warning fails the mapping for this Sage line.
                Return False
            End If
        End If

        ' Ignore All keeps missing lines: DeleteNonExistingLine is cleared, so no deletion
        ' placeholder is added unless DeleteAllMissingLines is already set.
        If salesOrderDTO.SalesOrderBaseDTO.IgnoreAllWarnings Then
            salesOrderDTO.DeleteNonExistingLine = False
        End If

        If salesOrderDTO.DeleteNonExistingLine OrElse salesOrderDTO.SalesOrderBaseDTO.DeleteAllMissingLines Then
            ' A placeholder DTO carries the Sage line with IsDeleted set, so it is treated as a
            ' deletion and skipped by the creation loop.
            Dim salesOrderItemDTO As New SalesOrderItemDTO
            salesOrderItemDTO.SageObject = sopOrderReturnLine
            salesOrderItemDTO.LineNumber = currentIndex
            salesOrderItemDTO.IsDeleted = True
            salesOrderDTO.SalesOrderItemList.Add(salesOrderItemDTO)

        End If

        Return True
    End Function

    Protected Overrides Sub OnWarningIgnored(optionChosen As WarningOption)
        MyBase.OnWarningIgnored(optionChosen)
        ' Setting DeleteAllMissingLines on the order makes every later missing line in this
        ' validation a deletion without a prompt.
        If optionChosen.Id = "DeleteAll" Then
            _orderDto.SalesOrderBaseDTO.DeleteAllMissingLines = True
        End If
    End Sub

    Private Shared _instance As IDTOValidator

    ''' <summary>
    ''' The instance is created on first read and reused afterwards, so every caller shares its
    ''' _orderDto and MessageParameters state.
    ''' </summary>
    Public Shared ReadOnly Property GetInstance As IDTOValidator
        Get
            If _instance Is Nothing Then
                _instance = New DetailLineMappingValidator()
            End If
            Return _instance
        End Get
    End Property

End Class
End Namespace
