' Binds the lines of an incoming sales document DTO to the lines of its Sage order before saving.
' For a new order, every DTO line gets a fresh Sage line of the matching kind, carrying the
' header's analysis codes. For an existing order, numbered DTO lines beyond the current Sage lines
' must run consecutively. Each existing Sage line is then matched by its 1-based position to the
' DTO line with that number, and unmatched Sage lines can be queued for deletion after a warning.
' DTO lines left unmatched become new Sage lines, and the order DTO is kept in a field so the
' warning callback can record the delete choice.
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Finance.Server.SOP
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Sage.Accounting.Common.Extensions
Imports Sage.Accounting.OrderProcessing
Imports Sage.Accounting.SOP

Namespace Prilelia.Sage200.Finance.Server.Validation.SOP


    ''' <summary>
    ''' TDetail must be a SalesOrderItemDTO with a parameterless constructor because Sage lines
    ''' missing from the DTO are represented by newly built TDetail placeholders.
    ''' </summary>
    Public Class DetailLineMappingValidator(Of TDetail As {SalesOrderItemDTO, New})
        Inherits DTOWarningValidator(Of SalesOrderDTOBase)

        Private _salesOrderSDAO As ISalesOrderSDAO

        ''' <summary>
        ''' Resolved from InstancesManager under the key "ISalesOrderSDAO" on first read and then
        ''' cached; assigning it beforehand replaces the resolved instance.
        ''' </summary>
        Public Property SalesOrderSDAO As ISalesOrderSDAO
            Get
                If _salesOrderSDAO Is Nothing Then
                    _salesOrderSDAO = InstancesManager.Resolve(Of ISalesOrderSDAO)("ISalesOrderSDAO")
                End If
                Return _salesOrderSDAO
            End Get
            Set(value As ISalesOrderSDAO)
                _salesOrderSDAO = value
            End Set
        End Property

        Protected Overrides Function InternalValidate(objectToValidate As SalesOrderDTOBase) As Boolean

            Dim sopOrder As SOPOrderReturn = objectToValidate.SageObject

            Dim valid As Boolean = True
            MessageParameters = New List(Of String)()

            ' A new order has no Sage lines to match, so every DTO line is turned into a new Sage
            ' line and validation succeeds without the sequence or mapping checks.
            If sopOrder.IsNewOrder Then
                For j As Integer = 0 To objectToValidate.Children.Count - 1
                    Dim line As SalesOrderItemDTO = objectToValidate.Children(j)
                    Dim sageLine As SOPOrderReturnLine = CreateSOPLine(line, sopOrder)
                    line.SageObject = sageLine
                    SetupAnalysisCodes(sopOrder, sageLine)
                    line.IsNew = True
                Next
                Return True
            Else
                ' Fails the whole validation when the numbered lines beyond the existing Sage
                ' lines skip or repeat a number.
                If Not CheckOrderLinesAreInSequence(sopOrder, objectToValidate) Then
                    MyBase.AddMessage("LineNumbersNotInSequence")
                    Return False
                End If
            End If

            Dim totalLines As Integer = sopOrder.Lines.Count

            ' OnWarningIgnored writes the delete choice through this field, so it must be set
            ' before MapSageLineWithDTO can raise its warning.
            _orderDto = objectToValidate

            If Not _orderDto.IsHeaderOnly Then
                Dim hasLineWithoutLineNumber As Boolean
                For Each dtoLine As SalesOrderItemDTO In _orderDto.Children
                    If dtoLine.LineNumber Is Nothing Then
                        hasLineWithoutLineNumber = True
                        Exit For
                    End If
                Next

                ' One unnumbered line is enough to ask once whether to carry on; refusing the
                ' warning stops validation.
                If hasLineWithoutLineNumber Then
                    If Not MyBase.IgnoreWarning(_orderDto, "ExistingOrderWithoutLineNumbers", {_orderDto.SalesOrderBaseDTO.OrderTypeDesc.ToLower()}, Nothing, 0, False) Then
                        Return False
                    End If
                End If

                ' Sage lines are walked by 1-based position to match the DTO line numbers; the
                ' first type mismatch or refused warning aborts the remaining lines.
                For index As Integer = 1 To sopOrder.Lines.Count
                    Dim orderLine As SOPOrderReturnLine = sopOrder.Lines.Item(index - 1)
                    If Not MapSageLineWithDTO(index, totalLines, orderLine, objectToValidate) Then
                        Return False
                    End If
                Next

                For Each child In objectToValidate.Children
                    If Not child.IsDeleted AndAlso Not child.IsDirty Then
                        Dim sageLine As SOPOrderReturnLine = CreateSOPLine(child, sopOrder)
                        child.SageObject = sageLine
                        ' New lines on an existing order also start with the header's analysis codes.
                        If sageLine IsNot Nothing Then SetupAnalysisCodes(sopOrder, sageLine)
                        child.IsNew = True
                    End If
                Next

            End If

            Return valid

        End Function

        ''' <summary>
        ''' Copies analysis codes 1 to 20 from the order header onto the line by property name,
        ''' overwriting whatever the line held.
        ''' </summary>
        Protected Sub SetupAnalysisCodes(sopOrder As SOPOrderReturn, line As SOPOrderReturnLine)
            For i As Short = 1 To 20
                Dim orderAnalCode As String = sopOrder.GetAnalysisValueByPropertyName($"AnalysisCode{i}")
                line.GetAnalysisValueByPropertyName($"AnalysisCode{i}")
                line.SetAnalysisFieldValueByPropertyName($"AnalysisCode{i}", orderAnalCode)
            Next
        End Sub

        ''' <summary>
        ''' Loads the customer analysis code mappings whose DefaultFromCustomer flag is set.
        ''' </summary>
        Private Function GetCustAnalysisCodes() As Sage.Accounting.SOP.Views.SOPCustAnalysisCodeMappingViews
            Dim custAnCodes = New Sage.Accounting.SOP.Views.SOPCustAnalysisCodeMappingViews()
            custAnCodes.Query.Filters.Add(New Sage.ObjectStore.Filter("DefaultFromCustomer", True))
            custAnCodes.Find()
            Return custAnCodes
        End Function

        ''' <summary>
        ''' Only numbers greater than the existing Sage line count are checked, after sorting, for
        ''' consecutive values. Example: with three Sage lines, the numbers 1, 2, 5 and 6 leave 5
        ''' and 6, which pass, while 4 and 6, or 4 and 4, fail. Lines with no number are ignored,
        ''' and the check passes when no number exceeds the count.
        ''' </summary>
        Private Function CheckOrderLinesAreInSequence(order As SOPOrderReturn, dto As SalesOrderDTOBase) As Boolean
            Dim lines As BusinessListBase(Of TDetail) = dto.Children
            Dim linesWithLineNumber = From detailDTO In lines Where detailDTO.LineNumber IsNot Nothing

            Dim lineNumbers = linesWithLineNumber.OrderBy(Function(x) x.LineNumber.Value).Select(Function(x) x.LineNumber.Value).SkipWhile(Function(n) n <= order.Lines.Count)

            If lineNumbers.Count > 0 Then
                Dim inSequence As Boolean
                inSequence = lineNumbers.Zip(lineNumbers.Skip(1), Function(a, b) a + 1 = b).All(Function(x) x)
                Return inSequence
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Chooses the Sage line class from the DTO line type and attaches the line to the order;
        ''' any other line type yields Nothing.
        ''' </summary>
        Private Function CreateSOPLine(salesOrderItemDTO As SalesOrderItemDTO, sopOrder As SOPOrderReturn) As SOPOrderReturnLine
            Dim line As SOPOrderReturnLine = Nothing

            Select Case salesOrderItemDTO.LineType
                Case LineType.StandardItem : line = New SOPStandardItemLine() With {.SOPOrderReturn = sopOrder}
                Case LineType.AdditionalCharge : line = New SOPAdditionalChargeLine() With {.SOPOrderReturn = sopOrder}
                Case LineType.FreeText : line = New SOPFreeTextLine() With {.SOPOrderReturn = sopOrder}
                Case LineType.Comment : line = New SOPCommentLine() With {.SOPOrderReturn = sopOrder}
            End Select

            Return line
        End Function

        ''' <summary>
        ''' Finds the DTO line numbered currentIndex and requires its type to match the Sage line's
        ''' type before binding the two.
        ''' </summary>
        Private Function MapSageLineWithDTO(currentIndex As Integer, totalLinesInSage As Integer, sopOrderReturnLine As SOPOrderReturnLine, salesOrderDTO As SalesOrderDTOBase) As Boolean
            For Each salesOrderItemDTO As SalesOrderItemDTO In salesOrderDTO.Children
                If salesOrderItemDTO.LineNumber IsNot Nothing Then
                    If salesOrderItemDTO.LineNumber.Value = currentIndex Then
                        Select Case salesOrderItemDTO.LineType
                            Case LineType.AdditionalCharge
                                If Not sopOrderReturnLine.LineType = LineTypeEnum.EnumLineTypeCharge Then
                                    Me.AddMessage("Generic", $"Expected line type at {currentIndex} should be '{"Additional Charge"}'")
                                    Return False
                                End If
                            Case LineType.Comment
                                If Not sopOrderReturnLine.LineType = LineTypeEnum.EnumLineTypeComment Then
                                    Me.AddMessage("Generic", $"Expected line type at {currentIndex} should be '{"Comment"}'")
                                    Return False
                                End If
                            Case LineType.FreeText
                                If Not sopOrderReturnLine.LineType = LineTypeEnum.EnumLineTypeFreeText Then
                                    Me.AddMessage("Generic", $"Expected line type at {currentIndex} should be '{"Free Text"}'")
                                    Return False
                                End If
                            Case LineType.StandardItem
                                If Not sopOrderReturnLine.LineType = LineTypeEnum.EnumLineTypeStandard Then
                                    Me.AddMessage("Generic", $"Expected line type at {currentIndex} should be '{"Standard"}'")
                                    Return False
                                End If
                        End Select

                        ' Lets the save proceed past the manual price and discount warning for
                        ' this line, then marks the DTO line dirty so the new-line pass skips it.
                        Sage.Accounting.Application.AllowableWarnings.Add(sopOrderReturnLine, GetType(Sage.Accounting.Exceptions.PriceAndDiscountHaveManualValuesException))
                        salesOrderItemDTO.SageObject = sopOrderReturnLine
                        salesOrderItemDTO.IsDirty = True
                        Return True
                    End If

                End If
            Next

            ' No DTO line claims this Sage line. When missing lines may be deleted and no choice
            ' has been made yet, the user is asked once, and the answer kept in
            ' DeleteNonExistingLine is reused for every later missing line.
            If salesOrderDTO.SalesOrderBaseDTO.DeleteAllMissingLines And Not salesOrderDTO.DeleteNonExistingLine.HasValue Then
                Dim options As List(Of WarningOption) = {
                    New WarningOption("Delete", "Delete all missing lines from this order"),
                    New WarningOption("DontDelete", "Don't delete all missing lines from this order")
                                                          }.ToList()

                Dim warningForDeleteMissingLines As WarningMessageDTO = CreateWarningMessageDTO(salesOrderDTO, "OrderMissingLines", {salesOrderDTO.DocumentNo, salesOrderDTO.SalesOrderBaseDTO.OrderTypeDesc.ToLower()}, options, 0, False)
                ' Apply-to-all is offered only when the header holds more than one child.
                warningForDeleteMissingLines.AllowApplyToAll = (salesOrderDTO.SalesOrderBaseDTO.Children.Count > 1)

                If Not MyBase.IgnoreWarning(salesOrderDTO, warningForDeleteMissingLines) Then
                    Return False
                End If
            End If

            ' Deletion is represented by adding a deleted TDetail bound to the Sage line; if
            ' DeleteNonExistingLine is empty or False, the Sage line is kept.
            If salesOrderDTO.DeleteNonExistingLine.GetValueOrDefault(False) Then
                Dim line As SalesOrderItemDTO = New TDetail()
                line.SageObject = sopOrderReturnLine
                line.LineNumber = currentIndex
                line.IsDeleted = True
                salesOrderDTO.Children.AddChild(line)
            End If

            Return True
        End Function

        Dim _orderDto As Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header.SalesOrderDTOBase

        ''' <summary>
        ''' Translates the chosen warning option into DeleteNonExistingLine on the order being
        ''' validated; no option or an unknown id leaves it unchanged.
        ''' </summary>
        Protected Overrides Sub OnWarningIgnored(optionChosen As WarningOption)

            If optionChosen Is Nothing Then
                Return
            End If

            Select Case optionChosen.Id
                Case "Delete"
                    _orderDto.DeleteNonExistingLine = True

                Case "DontDelete"
                    _orderDto.DeleteNonExistingLine = False
            End Select

        End Sub
    End Class

End Namespace
