' Validates a free-text sales order line DTO and copies its values onto the Sage SOPFreeTextLine
' it wraps, reporting each failure through AddMessage. ValidateLine first checks and applies the
' description and quantity, and stops there if either fails. It then runs the tax code, price,
' discount, confirmation and nominal steps from this class and its base, collecting every failure
' instead of stopping at the first. Dates and picking-list and despatch-note comments are applied
' whatever the result, and the line's values are recalculated only when every step passed. Nominal
' defaults come from the order's customer through the PopulateDefaultNominalCodes override.
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Sage.Accounting
Imports Sage.Accounting.Common
Imports Sage.Accounting.Exceptions
Imports Sage.Accounting.SOP


Namespace Prilelia.Sage200.Finance.Server.Validation.SOP

    Public Class FreeTextLineTypeValidator
        Inherits ItemLineTypeBaseValidator(Of OrderFreeTextDTO)

        Protected Overrides ReadOnly Property ValidatorFor() As LineType
            Get
                Return LineType.FreeText
            End Get
        End Property

        Protected Overrides Function ValidateLine(objectToValidate As OrderFreeTextDTO) As Boolean
            Dim isValid As Boolean = True
            ' The DTO's SageObject is converted to SOPFreeTextLine here, so an object of another
            ' type makes this conversion throw.
            Dim rawFreeTextLine As SOPFreeTextLine = objectToValidate.SageObject

            isValid = PopulateRequiredData(rawFreeTextLine, objectToValidate)

            ' Without a description and a non-zero quantity, nothing else is applied to the line.
            If Not isValid Then
                Return isValid
            End If

            ' The parent order supplies the user permissions and ledger settings that the price,
            ' discount and confirmation steps consult.
            Dim rawSalesOrder As SOPOrderReturn = objectToValidate.OrderDTO.SageObject

            ' Each step from here runs even if an earlier one failed, so the caller gets a message
            ' for every bad field; isValid only ever moves from True to False.
            If Not PopulateTaxCode(rawFreeTextLine, objectToValidate) Then
                isValid = False
            End If
            If Not PopulatePrices(rawSalesOrder, rawFreeTextLine, objectToValidate) Then
                isValid = False
            End If

            If Not PopulateDiscount(rawSalesOrder, rawFreeTextLine, objectToValidate) Then
                isValid = False
            End If

            If Not PopulateConfirmationType(rawFreeTextLine, objectToValidate, rawSalesOrder) Then
                isValid = False
            End If

            If Not SetNominalSpecification(objectToValidate, rawFreeTextLine) Then
                isValid = False
            End If

            ' These two calls cannot fail and do not affect isValid.
            Me.PopulateDates(rawFreeTextLine, objectToValidate)
            Me.PopulatePickingListAndDespatchNote(rawFreeTextLine, objectToValidate)

            ' Recalculation runs only on a fully valid line; a rejected line keeps whatever values
            ' the successful steps already assigned.
            If isValid Then
                CType(rawFreeTextLine, SOPTradeLine).RecalculateValues()
            End If

            Return isValid
        End Function

        ''' <summary>
        ''' Both checks run, so a blank description and a missing quantity each add a message: a
        ''' description of spaces with quantity 0 adds ItemDescriptionRequired, then
        ''' LineQuantityRequired, and returns False. The line is changed only when both checks pass.
        ''' </summary>
        Private Function PopulateRequiredData(ByVal freeTextLine As SOPFreeTextLine, ByVal objectToValidate As OrderFreeTextDTO) As Boolean
            Dim valid As Boolean = True
            If Not ValidateItemDescription(objectToValidate.ItemDescription) Then
                valid = False
            End If
            If Not ValidateLineQuanity(objectToValidate.LineQuantity) Then
                Return False
            End If
            If Not valid Then
                Return valid
            End If

            freeTextLine.ItemDescription = objectToValidate.ItemDescription
            ' Registers Ex20284Exception as an allowable warning for this line before LineQuantity
            ' is set.
            Application.AllowableWarnings.Add(freeTextLine, GetType(Ex20284Exception))
            ' The nullable Double is converted to Decimal; HasValue was confirmed by
            ' ValidateLineQuanity above.
            freeTextLine.LineQuantity = CType(objectToValidate.LineQuantity.Value, Decimal)
            Return valid
        End Function

        Private Function ValidateItemDescription(itemDescription As String) As Boolean
            If String.IsNullOrWhiteSpace(itemDescription) Then
                AddMessage("ItemDescriptionRequired")
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Null or exactly 0.0 fails; a negative value such as -2 passes this check.
        ''' </summary>
        Protected Function ValidateLineQuanity(lineQuantity As Double?) As Boolean
            If Not lineQuantity.HasValue OrElse lineQuantity.Value = 0.0 Then
                AddMessage("LineQuantityRequired")
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' The DTO's ConfirmationRequired text is used only when the order's user permission allows
        ''' overriding the confirmation method and the text is not blank. Otherwise the line is
        ''' reset to the ledger's default free-text intent, replacing whatever intent the line had.
        ''' This step always returns True.
        ''' </summary>
        Private Function PopulateConfirmationType(ByVal freeTextLine As SOPFreeTextLine, ByVal copyFrom As OrderFreeTextDTO, ByVal sopOrder As SOPOrderReturn) As Boolean
            Dim valid As Boolean = True

            If sopOrder.SOPUserPermission.OverrideConfirmationMethod AndAlso Not String.IsNullOrWhiteSpace(copyFrom.ConfirmationRequired) Then
                freeTextLine.ConfirmationIntentType = SalesOrderSDAO.FindConfirmationValue(copyFrom.ConfirmationRequired)
            Else
                If sopOrder.SOPLedger.Setting.DefaultFreeTextConfirmIntent <> freeTextLine.ConfirmationIntentType Then
                    freeTextLine.ConfirmationIntentType = sopOrder.SOPLedger.Setting.DefaultFreeTextConfirmIntent
                End If
            End If
            ' For OnHold or RequiresModification intents the picking-list and despatch-note
            ' comments are copied here; ValidateLine copies them again later in every case.
            If freeTextLine.ConfirmationIntentType = SOPConfirmationIntentEnum.OnHold OrElse freeTextLine.ConfirmationIntentType = SOPConfirmationIntentEnum.RequiresModification Then
                PopulatePickingListAndDespatchNote(freeTextLine, copyFrom)
            End If

            Return valid
        End Function

        ''' <summary>
        ''' A trailing % marks a percentage, otherwise the text is a value: " 12.5% " trims to
        ''' "12.5%" and sets UnitDiscountPercent to 12.5, while "7" sets UnitDiscountValue to 7.
        ''' Unparsable text adds InvalidUseOfDiscount and returns False. Blank text, or a user
        ''' without the override permission, leaves the line's discount unchanged and returns True.
        ''' </summary>
        Protected Function PopulateDiscount(ByVal sopOrder As SOPOrderReturn, sopOrderLine As SOPOrderReturnLine, ByVal copyFrom As OrderFreeTextDTO) As Boolean
            If Not String.IsNullOrWhiteSpace(copyFrom.UnitDiscount) Then
                If sopOrder.SOPUserPermission.OverridePricesDiscounts Then
                    Dim discountPercent = sopOrderLine.UnitDiscountPercent
                    Dim discountValue = sopOrderLine.UnitDiscountValue
                    Application.AllowableWarnings.Add(sopOrderLine, GetType(Ex20320Exception))
                    Dim isPercentDiscount As Boolean = copyFrom.UnitDiscount.Trim().EndsWith("%")
                    Dim discount As Decimal
                    ' For a percentage, the % is cut off the trimmed text; a value keeps the
                    ' original untrimmed string, which Decimal.TryParse accepts with surrounding
                    ' spaces.
                    Dim discountString As String = If(isPercentDiscount, copyFrom.UnitDiscount.Trim().Substring(0, copyFrom.UnitDiscount.Trim.Length - 1), copyFrom.UnitDiscount)

                    If Decimal.TryParse(discountString, discount) = False Then
                        AddMessage("InvalidUseOfDiscount")
                        Return False
                    End If
                    If isPercentDiscount Then
                        sopOrderLine.UnitDiscountPercent = CType(discountString, Decimal)
                    Else
                        sopOrderLine.UnitDiscountValue = CType(copyFrom.UnitDiscount, Decimal)
                    End If
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' A supplied UnitPrice is written with no permission check, after registering
        ''' Ex20319Exception as an allowable warning for the line. The cost is copied only when the
        ''' resulting selling price is not negative and the supplied cost is above zero, so a cost
        ''' of 0 or less leaves CostPrice untouched. Always returns True; derived classes may
        ''' override it.
        ''' </summary>
        Protected Overridable Function PopulatePrices(ByVal sopOrder As SOPOrderReturn, sopOrderLine As SOPOrderReturnLine, ByVal copyfrom As OrderFreeTextDTO) As Boolean

            If copyfrom.UnitPrice.HasValue Then
                Application.AllowableWarnings.Add(sopOrderLine, GetType(Ex20319Exception))
                sopOrderLine.UnitSellingPrice = copyfrom.UnitPrice.Value
            End If

            If sopOrderLine.UnitSellingPrice >= 0 Then
                If copyfrom.UnitCost.HasValue AndAlso copyfrom.UnitCost.Value > 0 Then
                    sopOrderLine.CostPrice = copyfrom.UnitCost.Value
                End If
            End If
            Return True
        End Function

        Protected Sub PopulatePickingListAndDespatchNote(ByVal sopLine As SOPOrderReturnLine, ByVal copyFrom As OrderFreeTextDTO)
            If Not String.IsNullOrWhiteSpace(copyFrom.PickingList) Then
                sopLine.PickingListComment = copyFrom.PickingList
            End If
            If Not String.IsNullOrWhiteSpace(copyFrom.DespatchNote) Then
                sopLine.DespatchNoteComment = copyFrom.DespatchNote
            End If
        End Sub

        ''' <summary>
        ''' Only the date part is kept, so any time of day is dropped and midnight of the same day
        ''' is stored.
        ''' </summary>
        Protected Sub PopulateDates(ByVal sopLine As SOPOrderReturnLine, ByVal copyFrom As OrderFreeTextDTO)
            If copyFrom.RequestDeliveryDate.HasValue Then
                sopLine.RequestedDeliveryDate = copyFrom.RequestDeliveryDate.Value.Date
            End If

            If copyFrom.PromiseDeliveryDate.HasValue Then
                sopLine.PromisedDeliveryDate = copyFrom.PromiseDeliveryDate.Value.Date
            End If
        End Sub

        ''' <summary>
        ''' Free-text lines take their default nominal account, cost centre and department from the
        ''' order's customer.
        ''' </summary>
        Protected Overrides Sub PopulateDefaultNominalCodes(ByVal salesOrderLine As OrderFreeTextDTO, ByVal sopLine As SOPOrderReturnLine, ByVal sopSetting As SOPSetting)
            PopulateCustomerDefaultNominalCodes(salesOrderLine, sopLine)
        End Sub
    End Class

End Namespace
