' Copies a purchase order line's requested delivery dates onto its Sage POP line and checks them
' along the way, but only for standard, free-text and charge lines. Each entry must have both a
' date and a quantity, or neither. Entries with a positive quantity are written in turn to the
' line's RequestedDeliveryDates slots and summed. That sum may not exceed the line quantity, and
' when any entries were given it may not fall short of it either. Problems are reported through
' AddMessage with the entry number as the parameter, and the first failure ends the check with
' False.
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header
Imports Prilelia.Sage200.Server.Validation
Imports Sage.Accounting.Exceptions
Imports Sage.Accounting.Exceptions.Commercials
Imports Sage.Accounting.Exceptions.Financials
Imports Sage.Accounting.OrderProcessing
Imports Sage.Accounting.PersistentObjects
Imports Sage.ObjectStore
Imports Sage.Accounting.Exceptions.Common
Imports Sage.Accounting.POP
Imports Sage.Common

Namespace Prilelia.Sage200.Finance.Server.Validation.Detail
    Public Class MultipleDeliveryDatesValidator
        Inherits DTOWarningValidator(Of PurchaseOrderDetailDTO)

        Protected Overrides Function InternalValidate(objectToValidate As PurchaseOrderDetailDTO) As Boolean
            Dim valid As Boolean = True

            If objectToValidate.SageObject Is Nothing Then Throw New Exception("Sage Object not set")

            ' Other line types pass without any delivery dates being written.
            Select Case DirectCast(objectToValidate.SageObject, POPOrderReturnLine).LineType
                Case LineTypeEnum.EnumLineTypeStandard, LineTypeEnum.EnumLineTypeFreeText, LineTypeEnum.EnumLineTypeCharge
                    valid = PopulateMultipleDeliveryDates(CType(objectToValidate.SageObject, POPOrderReturnLine), objectToValidate, CType(objectToValidate.OrderDTO.SageObject, POPOrderReturn))
            End Select

            Return valid
        End Function

        Private Function PopulateMultipleDeliveryDates(line As POPOrderReturnLine, copyFrom As PurchaseOrderDetailDTO, ByVal popOrder As POPOrderReturn) As Boolean

            Dim runningTotal As Integer = 0
            Dim index As Integer = 0
            Dim MessageIndex As String = String.Empty

            ' index counts only the entries actually written, so it is both the target slot and
            ' the basis of the message number; e.g. with a blank first entry and a second entry of
            ' 5, the second is written to slot 0 and reported as entry 1.
            For Each deliveryDate In copyFrom.MultipleDeliveryDates

                MessageIndex = (index + 1).ToString()
                MessageParameters = {MessageIndex}.ToList()


                ' An entry with a date and the full line quantity, after earlier entries have been
                ' counted, ends the loop before it is counted or written.
                If runningTotal > 0 AndAlso deliveryDate.Quantity = copyFrom.LineQuantity And (deliveryDate.DeliveryDate.HasValue AndAlso deliveryDate.Quantity.HasValue) Then
                    Exit For
                End If


                If deliveryDate.DeliveryDate.HasValue OrElse deliveryDate.Quantity.HasValue Then

                    ' Having exactly one of date and quantity set is an error; an entry with both
                    ' blank is skipped without a message.
                    If (Not deliveryDate.DeliveryDate.HasValue AndAlso deliveryDate.Quantity.HasValue) OrElse (deliveryDate.DeliveryDate.HasValue AndAlso Not deliveryDate.Quantity.HasValue) Then
                        AddMessage("RequestedDateNotBlank")
                        Return False
                    End If

                    ' Zero or negative quantities are neither summed nor written, and they leave
                    ' index unchanged.
                    If deliveryDate.Quantity > 0 Then

                        runningTotal += deliveryDate.Quantity
                        ' For a line quantity of 10, entries of 6 and 5 reach 11 here and fail on
                        ' the second entry.
                        If runningTotal > copyFrom.LineQuantity Then
                            AddMessage("RequestedDeliveryQuantitiesGreater")
                            Return False
                        End If


                        ' Existing slots are overwritten in place; a new slot is added only when
                        ' the collection holds fewer than index + 1 items.
                        If Not line.RequestedDeliveryDates.Count >= index + 1 Then
                            line.RequestedDeliveryDates.AddNew()
                        End If

                        Try
                            With line.RequestedDeliveryDates(index)
                                If deliveryDate.DeliveryDate IsNot Nothing Then
                                    .DeliveryDate = deliveryDate.DeliveryDate

                                    If deliveryDate.Quantity IsNot Nothing Then
                                        .Quantity = deliveryDate.Quantity
                                    End If
                                End If
                            End With
                        Catch ex As Ex20503Exception

                        Catch ex As DeliveryDateIsEarlierThanOrderDateException

                            ' The exception interrupts the With block, so any assignment after the
                            ' one that threw is skipped; if the warning is ignored, the loop goes
                            ' on to the next entry.
                            If Not IgnoreWarning(copyFrom, "DateEarlierThanOrderDate") Then

                                Return False
                            End If

                        Finally
                            ' Runs whether the writes succeed or a caught exception was passed
                            ' over, so the next written entry always targets the next slot.
                            index += 1
                        End Try

                    End If
                End If
            Next


            ' An empty list skips this check; otherwise, e.g., entries of 4 and 3 against a line
            ' quantity of 10 leave a total of 7 and fail.
            If copyFrom.MultipleDeliveryDates.Count > 0 Then
                If runningTotal < copyFrom.LineQuantity Then
                    AddMessage("RequestedDeliveryQuantitiesLessThan")
                    Return False
                End If
            End If

            Return True

        End Function
    End Class
End Namespace
