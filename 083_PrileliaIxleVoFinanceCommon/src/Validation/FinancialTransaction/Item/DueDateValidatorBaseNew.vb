' Base for due-date validators, with a helper that turns an invoice date and a payment-term code
' into a due date.
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Common.Data

Namespace Validation.FinancialTransaction.Item

    Public MustInherit Class DueDateValidatorBaseNew : Inherits ItemValidatorNew

#Region "   Public Properties    "

        Public Property TodaysDate As ITodaysDate

#End Region ' Public Properties

#Region "   Protected Methods   "

        ''' <summary>
        ''' The first character picks the rule and the rest is the day count. "I30" on 10 March
        ''' gives 9 April. "E30" starts from 1 April and adds 29 days, giving 30 April. Any other
        ''' prefix returns the default Date.
        ''' </summary>
        Protected Function GetDueDate(invdate As Date, payterm As String) As Date
            Dim termdays As Double = CDbl(payterm.Substring(1))
            Dim termprefix As String = payterm.Substring(0, 1)
            Dim duedate As Date

            Select Case termprefix
                Case "I" : duedate = invdate.AddDays(termdays)
                Case "E" : Dim mth1 = invdate.AddMonths(1) : Dim strdate As New Date(mth1.Year, mth1.Month, 1) : Return strdate.AddDays(termdays - 1)
            End Select

            Return duedate
        End Function

#End Region ' Protected Methods

    End Class ' DueDateValidatorBaseNew

End Namespace ' Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
