' Checks and fills in the four settlement discount tiers of an invoice. InternalValidate first
' handles invoices whose due date is not after their invoice date by putting everything on tier 1.
' Otherwise it checks the tier order through CheckDaysOrPercentageOrder and each tier through
' ValidateSettlementDiscount, both of which report through AddMessage. If no tier was entered, the
' tiers are built from the settlement category's days and percentages read through CESettDAO, and
' each is clipped to the due date. CESettDAO must be set before a category lookup can run.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Common.Data.CE
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types

Namespace Validation.FinancialTransaction.Item
    ''' <summary>
    ''' Calculates the Settlement Discount Dates for the Invoice DTO
    ''' </summary>
    Public Class SettlementDiscountDatesValidatorNew
        Inherits SEDTOValidatorNew(Of InvoiceBaseDTO)

#Region "Attributes"

        ''' <summary>
        ''' Source of the days and percentages for each settlement category; it is read only when no
        ''' tier was entered and a category is present.
        ''' </summary>
        Private _CESettDAO As ICESettDAO
#End Region

#Region " Properties "

        'Property for the DAO object.
        ''' <summary>
        ''' spring injection
        ''' </summary>
        Public Property CESettDAO() As ICESettDAO
            Get
                Return _CESettDAO
            End Get
            Set(ByVal value As ICESettDAO)
                _CESettDAO = value
            End Set
        End Property

#End Region
#Region "Methods"

        Protected Overrides Function InternalValidate(ByVal invoiceBaseDTO As InvoiceBaseDTO) As Boolean
            Dim anyFound As Boolean = False

            ' The parameters are captured before any tier is changed, so messages show tier 1's
            ' date and the category as supplied.
            MessageParameters = New List(Of String)(New String() {invoiceBaseDTO.SettlementDiscount1.SettleByDate.ToString, invoiceBaseDTO.SettlementCategory})

            With invoiceBaseDTO

                ' An invoice due on its own date leaves no time for a discount, so tier 1 gets
                ' zero days, zero percent and the due date, and tiers 2 to 4 are cleared. This
                ' returns before the category fallback below.
                If .Dated = .DueDate Then
                    .SettlementDiscount1.Days = 0
                    .SettlementDiscount1.SettleByDate = .DueDate
                    .SettlementDiscount1.Percentage = 0
                    SetToNothing(invoiceBaseDTO)
                    Return True
                End If

                ' A due date before the invoice date makes Days negative: dated the 10th and due
                ' the 7th gives -3, with the settle-by date set to the due date and no discount.
                If .DueDate < .Dated Then
                    .SettlementDiscount1.Days = DateDiff("d", .Dated, .DueDate)
                    .SettlementDiscount1.SettleByDate = .DueDate
                    .SettlementDiscount1.Percentage = 0
                    SetToNothing(invoiceBaseDTO)
                    Return True
                End If

                ' Check Days / Percentage order is correct
                If Not CheckDaysOrPercentageOrder(invoiceBaseDTO) Then Return False

                ' anyFound is passed by reference through all four calls and becomes true once any
                ' tier holds a percentage, a value or a date. The first tier that fails stops the
                ' later tiers from being checked.
                If Not ValidateSettlementDiscount(.SettlementDiscount1, invoiceBaseDTO, anyFound) Then Return False
                If Not ValidateSettlementDiscount(.SettlementDiscount2, invoiceBaseDTO, anyFound) Then Return False
                If Not ValidateSettlementDiscount(.SettlementDiscount3, invoiceBaseDTO, anyFound) Then Return False
                If Not ValidateSettlementDiscount(.SettlementDiscount4, invoiceBaseDTO, anyFound) Then Return False
            End With

            With invoiceBaseDTO

                ' Only when nothing was entered does the account's category fill a missing one, so
                ' that the defaults below can be looked up.
                If Not anyFound AndAlso .SettlementCategory Is Nothing AndAlso Not .AccountDTO Is Nothing Then
                    .SettlementCategory = .AccountDTO.SettlementCategory
                End If

                If Not anyFound AndAlso Not String.IsNullOrWhiteSpace(.SettlementCategory) Then
                    ' Defaults are applied tier by tier, and each settle-by date is the invoice
                    ' date plus that tier's days.
                    Dim settDTO As CESettDTO = Me.CESettDAO.GetData(.SettlementCategory)

                    .SettlementDiscount1.Days = settDTO.Days1
                    .SettlementDiscount1.SettleByDate = DateAdd("d", settDTO.Days1, .Dated)
                    .SettlementDiscount1.Percentage = settDTO.Percent1

                    ' A tier that falls past the due date is clipped to it, and the dates of later
                    ' tiers are cleared before returning. For example, an invoice dated 1 March
                    ' with Days1 of 10 and due 5 March gives 11 March, which is clipped to 5
                    ' March, and tiers 2 to 4 lose only their dates.
                    If .SettlementDiscount1.SettleByDate > .DueDate Then
                        .SettlementDiscount1.SettleByDate = .DueDate
                        .SettlementDiscount2.SettleByDate = Nothing
                        .SettlementDiscount3.SettleByDate = Nothing
                        .SettlementDiscount4.SettleByDate = Nothing
                        Return True
                    End If

                    .SettlementDiscount2.Days = settDTO.Days2
                    .SettlementDiscount2.SettleByDate = DateAdd("d", settDTO.Days2, .Dated)
                    .SettlementDiscount2.Percentage = settDTO.Percent2

                    If .SettlementDiscount2.SettleByDate > .DueDate Then
                        .SettlementDiscount2.SettleByDate = .DueDate
                        .SettlementDiscount3.SettleByDate = Nothing
                        .SettlementDiscount4.SettleByDate = Nothing
                        Return True
                    End If

                    .SettlementDiscount3.Days = settDTO.Days3
                    .SettlementDiscount3.SettleByDate = DateAdd("d", settDTO.Days3, .Dated)
                    .SettlementDiscount3.Percentage = settDTO.Percent3

                    If .SettlementDiscount3.SettleByDate > .DueDate Then
                        .SettlementDiscount3.SettleByDate = .DueDate
                        .SettlementDiscount4.SettleByDate = Nothing
                        Return True
                    End If

                    .SettlementDiscount4.Days = settDTO.Days4
                    .SettlementDiscount4.SettleByDate = DateAdd("d", settDTO.Days4, .Dated)
                    .SettlementDiscount4.Percentage = settDTO.Percent4

                    If .SettlementDiscount4.SettleByDate > .DueDate Then
                        .SettlementDiscount4.SettleByDate = .DueDate
                    End If

                End If

            End With

            ' Misc project has now popped the settlement discount details onto the item - now copy the settlement category off.
            With invoiceBaseDTO
                ' Also covers invoices whose tiers were entered by hand, copying the account's
                ' category when none is set.
                If .SettlementCategory Is Nothing AndAlso Not .AccountDTO Is Nothing Then
                    .SettlementCategory = .AccountDTO.SettlementCategory
                End If
            End With

            Return True
        End Function

        ''' <summary>
        ''' Validate the settlement discount.
        ''' </summary>
        Protected Overridable Function ValidateSettlementDiscount(ByVal settlementDiscount As SettlementDiscountDTO, ByVal invoiceBaseDTO As InvoiceBaseDTO, ByRef anyFound As Boolean) As Boolean

            With settlementDiscount

                ' A tier counts as entered when it has a non-zero percentage, a non-zero value or
                ' any settle-by date. An entered tier then needs a date plus a percentage or
                ' value, and the date must lie between the invoice date and the due date
                ' inclusive.
                If (.Percentage.HasValue AndAlso .Percentage <> 0) OrElse
                (.DiscountValue.HasValue AndAlso .DiscountValue.Value <> 0) OrElse
                .SettleByDate.HasValue Then

                    anyFound = True

                    If (Not .Percentage.HasValue And Not .DiscountValue.HasValue) OrElse
                       Not .SettleByDate.HasValue Then
                        Me.AddMessage("NotEnteredBothDatesDiscounts")
                        Return False
                    End If

                    If .SettleByDate < invoiceBaseDTO.Dated Then
                        Me.AddMessage("InvalidSettlementDiscountDate")
                        Return False
                    End If

                    If .SettleByDate > invoiceBaseDTO.DueDate Then
                        Me.AddMessage("InvalidSettlementDiscountDateAfterDueDate")
                        Return False
                    End If

                Else
                    ' A tier that was not entered is set to zero percent and no date; its days and
                    ' discount value are left unchanged.
                    .Percentage = 0
                    .SettleByDate = Nothing
                End If

            End With

            Return True
        End Function

        ''' <summary>
        ''' Requires that percentages never rise and days never fall from one tier to the next. All
        ''' six checks run, so each breach adds its own message, and 0 days marks an unused tier. A
        ''' comparison against an empty earlier percentage gives Nothing and does not fail: tier 1
        ''' at 2% with tier 2 at 3% fails, while tier 2 at 2% with tier 1 empty passes.
        ''' </summary>
        Protected Overridable Function CheckDaysOrPercentageOrder(ByVal invoiceBaseDTO As InvoiceBaseDTO) As Boolean

            Dim OK As Boolean = True

            With invoiceBaseDTO
                If .SettlementDiscount2.Percentage.HasValue AndAlso _
                .SettlementDiscount2.Percentage > .SettlementDiscount1.Percentage Then
                    Me.AddMessage("SettlementDiscountInvalidRate")
                    OK = False
                End If

                If .SettlementDiscount3.Percentage.HasValue AndAlso _
                .SettlementDiscount3.Percentage > .SettlementDiscount2.Percentage Then
                    Me.AddMessage("SettlementDiscountInvalidRate")
                    OK = False
                End If

                If .SettlementDiscount4.Percentage.HasValue AndAlso _
                .SettlementDiscount4.Percentage > .SettlementDiscount3.Percentage Then
                    Me.AddMessage("SettlementDiscountInvalidRate")
                    OK = False
                End If

                If .SettlementDiscount2.Days <> 0 AndAlso _
                .SettlementDiscount2.Days < .SettlementDiscount1.Days Then
                    Me.AddMessage("SettlementDiscountInvalidDaysEntered")
                    OK = False
                End If

                If .SettlementDiscount3.Days <> 0 AndAlso _
                .SettlementDiscount3.Days < .SettlementDiscount2.Days Then
                    Me.AddMessage("SettlementDiscountInvalidDaysEntered")
                    OK = False
                End If

                If .SettlementDiscount4.Days <> 0 AndAlso _
                .SettlementDiscount4.Days < .SettlementDiscount3.Days Then
                    Me.AddMessage("SettlementDiscountInvalidDaysEntered")
                    OK = False
                End If
            End With

            Return OK
        End Function

        ''' <summary>
        ''' Sets tiers 2 to 4 to zero days, no date and zero percent, leaving only tier 1.
        ''' </summary>
        Private Sub SetToNothing(ByVal invoiceBaseDTO As InvoiceBaseDTO)

            With invoiceBaseDTO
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
