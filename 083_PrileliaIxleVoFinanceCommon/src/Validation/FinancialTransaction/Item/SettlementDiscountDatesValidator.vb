Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common.Data.CE
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Item

    ''' <summary>
    ''' <para>
    ''' In the legacy system, Customer and Supplier initialy released had a Terms_ field which was made up of: terms and Credit Terms.</para>
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SettlementDiscountDatesValidator
        Inherits SEDTOValidator(Of InvoiceBaseDTO)

        ''' <summary>
        ''' Settlement Discount data access object (DAO)
        ''' </summary>
        ''' <value>The settlement discount data access object</value>
        ''' <returns>The settlement discount data access object</returns>
        ''' <remarks>Property needs to be set externally by Spring</remarks>
        Public Property CESettDAO() As ICESettDAO

#Region " 3 Strategy methods "
        Protected Overrides Function Validate(ByVal invoiceBaseDTO As InvoiceBaseDTO) As Boolean

            Dim anyFound As Boolean = False

            'IANE 3474 - 3460 Settlement Dates and Discounts FS 1.0.1.doc
            'Zero settlement date 
            With invoiceBaseDTO
                ' Default the settlement dates.
                If .Dated = .DueDate Then
                    .SettlementDiscount1.Days = 0
                    .SettlementDiscount1.SettleByDate = .DueDate
                    .SettlementDiscount1.Percentage = 0
                    SetToNothing(invoiceBaseDTO)
                    Return True
                ' A due date before the invoice date gives negative days, e.g. Dated the 10th and
                ' DueDate the 5th gives -5. Percentages are zeroed and the zero-days rule is
                ' applied instead of the category defaults.
                ElseIf .DueDate < .Dated Then

                    'IANECS-1194
                    'In the case of a zero settlement period (i.e. zero due date), 
                    'set to zero as above, but handle zero days/percent validation 
                    'Instead of defaulting to the voucher total
                    .SettlementDiscount1.Days = DateDiff("d", .Dated, .DueDate)
                    .SettlementDiscount1.SettleByDate = .DueDate
                    .SettlementDiscount1.Percentage = 0
                    SetToNothing(invoiceBaseDTO)
                    Return True
                    'end IANECS-1194

                ElseIf Not CheckDaysOrPercentageOrder(invoiceBaseDTO) Then
                    Return False
                ElseIf Not ValidateSettlementDiscount(.SettlementDiscount1, invoiceBaseDTO, anyFound) Then
                    ' Lines are checked 1 to 4 and stop at the first failure. anyFound is passed
                    ' by reference and builds up across lines, so one entered line blocks the
                    ' category defaults below.
                    Return False
                ElseIf Not ValidateSettlementDiscount(.SettlementDiscount2, invoiceBaseDTO, anyFound) Then
                    Return False
                ElseIf Not ValidateSettlementDiscount(.SettlementDiscount3, invoiceBaseDTO, anyFound) Then
                    Return False
                ElseIf Not ValidateSettlementDiscount(.SettlementDiscount4, invoiceBaseDTO, anyFound) Then
                    Return False
                End If
            End With

            '3369	Item Level Financial Transactions DTO validation does not consider that some lines have no Account (GL case)
            'Added condition to verify nullable SettlementCategory
            If Not anyFound AndAlso invoiceBaseDTO.SettlementCategory Is Nothing AndAlso invoiceBaseDTO.AccountDTO IsNot Nothing Then
                ' The category is taken from the account only when nothing was entered and the
                ' item has none. GL lines without an account keep Nothing.
                invoiceBaseDTO.SettlementCategory = invoiceBaseDTO.AccountDTO.SettlementCategory
            End If

            With invoiceBaseDTO
                'Have a Settb_ and no settlement dates
                'Do this only if there are no settlement dates.  Otherwise do not default it.
                If Not anyFound AndAlso Not String.IsNullOrWhiteSpace(.SettlementCategory) Then
                    ' Each line's date is Dated plus that line's days, e.g. Dated 1 March with
                    ' Days1 = 10 gives 11 March.
                    Dim CCData As Types.CE.CESettDTO = CESettDAO.GetData(.SettlementCategory)

                    'Have to add code in all the blocks (1,2,3,4) because we find that Account Category 
                    'has invalid data.

                    'first block
                    .SettlementDiscount1.Days = CCData.Days1
                    .SettlementDiscount1.SettleByDate = DateAdd("d", CCData.Days1, .Dated)
                    .SettlementDiscount1.Percentage = CCData.Percent1

                    ' Once a line's date would pass the due date, it is capped at the due date and
                    ' the later dates are cleared. Later lines keep their Days and Percentage, and
                    ' the method returns here.
                    If .SettlementDiscount1.SettleByDate > .DueDate Then

                        .SettlementDiscount1.SettleByDate = .DueDate
                        .SettlementDiscount2.SettleByDate = Nothing
                        .SettlementDiscount3.SettleByDate = Nothing
                        .SettlementDiscount4.SettleByDate = Nothing
                        'Validation done
                        Return True

                    End If

                    'second block
                    .SettlementDiscount2.Days = CCData.Days2
                    .SettlementDiscount2.SettleByDate = DateAdd("d", CCData.Days2, .Dated)
                    .SettlementDiscount2.Percentage = CCData.Percent2

                    If .SettlementDiscount2.SettleByDate > .DueDate Then

                        .SettlementDiscount2.SettleByDate = .DueDate
                        .SettlementDiscount3.SettleByDate = Nothing
                        .SettlementDiscount4.SettleByDate = Nothing
                        'Validation done
                        Return True
                    End If

                    'third block
                    .SettlementDiscount3.Days = CCData.Days3
                    .SettlementDiscount3.SettleByDate = DateAdd("d", CCData.Days3, .Dated)
                    .SettlementDiscount3.Percentage = CCData.Percent3

                    If .SettlementDiscount3.SettleByDate > .DueDate Then

                        .SettlementDiscount3.SettleByDate = .DueDate
                        .SettlementDiscount4.SettleByDate = Nothing
                        'Validation done
                        Return True
                    End If

                    'fourth block, must be equal to or less than invoice due date
                    .SettlementDiscount4.Days = CCData.Days4
                    .SettlementDiscount4.SettleByDate = DateAdd("d", CCData.Days4, .Dated)
                    .SettlementDiscount4.Percentage = CCData.Percent4
                    If .SettlementDiscount4.SettleByDate > .DueDate Then
                        .SettlementDiscount4.SettleByDate = .DueDate
                    End If

                End If
            End With

            '3369	Item Level Financial Transactions DTO validation does not consider that some lines have no Account (GL case)
            'Added condition to verify nullable SettlementCategory
            If invoiceBaseDTO.SettlementCategory Is Nothing AndAlso invoiceBaseDTO.AccountDTO IsNot Nothing Then
                ' This also runs when discount lines were entered, which the earlier default
                ' skips.
                invoiceBaseDTO.SettlementCategory = invoiceBaseDTO.AccountDTO.SettlementCategory
            End If

            'Validation done
            Return True

        End Function

        ''' <summary>
        ''' A line counts as entered when it has a nonzero percentage, a nonzero value or a
        ''' settle-by date. An entered line needs a date and a percentage or value, and the date
        ''' must fall between Dated and DueDate inclusive.
        ''' </summary>
        Protected Overridable Function ValidateSettlementDiscount(ByVal settlementDiscount As SettlementDiscountDTO, ByVal invoiceBaseDTO As InvoiceBaseDTO, ByRef anyFound As Boolean) As Boolean
            With settlementDiscount
                If (.Percentage IsNot Nothing AndAlso .Percentage <> 0) OrElse (.DiscountValue IsNot Nothing AndAlso .DiscountValue.Value <> 0) OrElse .SettleByDate IsNot Nothing Then
                    anyFound = True
                    ' AndAlso binds tighter than OrElse. This fails when both amounts are Nothing,
                    ' or when the date is Nothing.
                    If .Percentage Is Nothing AndAlso .DiscountValue Is Nothing OrElse .SettleByDate Is Nothing Then
                        AddMessage("NotEnteredBothDatesDiscounts")
                        Return False
                    ElseIf .SettleByDate < invoiceBaseDTO.Dated Then
                        AddMessage("InvalidSettlementDiscountDate", SettleByDateProperty(settlementDiscount, invoiceBaseDTO))
                        Return False
                    ElseIf .SettleByDate > invoiceBaseDTO.DueDate Then
                        AddMessage("InvalidSettlementDiscountDateAfterDueDate", SettleByDateProperty(settlementDiscount, invoiceBaseDTO))
                        Return False
                    End If
                Else
                    ' DiscountValue is left as it was. Only the percentage and date are reset.
                    .Percentage = 0
                    .SettleByDate = Nothing

                End If
            End With


            Return True
        End Function

        Protected Overridable Function CheckDaysOrPercentageOrder(ByVal invoiceBaseDTO As InvoiceBaseDTO) As Boolean
            Dim isValid As Boolean = True

            With invoiceBaseDTO

                ' If the earlier percentage is Nothing, the nullable comparison gives Nothing,
                ' which If treats as False, so the check passes.
                If .SettlementDiscount2.Percentage IsNot Nothing AndAlso .SettlementDiscount2.Percentage > .SettlementDiscount1.Percentage Then
                    AddMessage("SettlementDiscountInvalidRate")
                    isValid = False
                End If

                If .SettlementDiscount3.Percentage IsNot Nothing AndAlso .SettlementDiscount3.Percentage > .SettlementDiscount2.Percentage Then
                    AddMessage("SettlementDiscountInvalidRate")
                    isValid = False
                End If

                If .SettlementDiscount4.Percentage IsNot Nothing AndAlso .SettlementDiscount4.Percentage > .SettlementDiscount3.Percentage Then
                    AddMessage("SettlementDiscountInvalidRate")
                    isValid = False
                End If

                ' Zero days counts as unset, so that line skips the order check.
                If .SettlementDiscount2.Days <> 0 Then
                    If .SettlementDiscount2.Days < .SettlementDiscount1.Days Then
                        AddMessage("SettlementDiscountInvalidDaysEntered")
                        isValid = False
                    End If
                End If

                If .SettlementDiscount3.Days <> 0 Then
                    If .SettlementDiscount3.Days < .SettlementDiscount2.Days Then
                        AddMessage("SettlementDiscountInvalidDaysEntered")
                        isValid = False
                    End If
                End If

                If .SettlementDiscount4.Days <> 0 Then
                    If .SettlementDiscount4.Days < .SettlementDiscount3.Days Then
                        AddMessage("SettlementDiscountInvalidDaysEntered")
                        isValid = False
                    End If
                End If

            End With

            Return isValid
        End Function

        Protected Overrides ReadOnly Property BaseProperties() As String()
            Get
                Return New String() {"SettlementDiscount1.SettleByDate", "SettlementCategory"}
            End Get
        End Property

        Private Function SettleByDateProperty(ByVal settlementDiscount As SettlementDiscountDTO, ByVal invoiceBaseDTO As InvoiceBaseDTO) As String
            If settlementDiscount Is invoiceBaseDTO.SettlementDiscount2 Then Return "SettlementDiscount2.SettleByDate"
            If settlementDiscount Is invoiceBaseDTO.SettlementDiscount3 Then Return "SettlementDiscount3.SettleByDate"
            If settlementDiscount Is invoiceBaseDTO.SettlementDiscount4 Then Return "SettlementDiscount4.SettleByDate"
            Return "SettlementDiscount1.SettleByDate"
        End Function

        Private Sub SetToNothing(ByVal invoiceBaseDTO As InvoiceBaseDTO)
            With invoiceBaseDTO
                'Default the settlement period and other lines
                .SettlementDiscount2.Days = 0
                .SettlementDiscount2.SettleByDate = Nothing
                .SettlementDiscount2.Percentage = 0
                .SettlementDiscount3.Days = 0
                .SettlementDiscount3.SettleByDate = Nothing
                .SettlementDiscount3.Percentage = 0
                .SettlementDiscount4.Days = 0
                .SettlementDiscount4.SettleByDate = Nothing
                .SettlementDiscount4.Percentage = 0
            End With
        End Sub

#End Region

    End Class
End Namespace
