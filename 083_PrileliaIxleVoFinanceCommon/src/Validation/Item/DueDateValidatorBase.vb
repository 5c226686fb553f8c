' Base for due-date validators, offering GetDueDate to turn an invoice date and a payment term
' into a due date.
Imports Prilelia.IxleVo.Common.Data

Namespace Validation.Item
Public MustInherit Class DueDateValidatorBase
    Inherits ItemValidator

    Private _TodaysDate As ITodaysDate

    Public Property TodaysDate As ITodaysDate
        Set(ByVal Value As ITodaysDate)
            _TodaysDate = Value
        End Set
        Get
            Return _TodaysDate
        End Get
    End Property

    Protected Function GetDueDate(ByVal invdate As Date, ByVal payterm As String) As Date
        Dim dueDate As Date
        ' The term is one letter followed by a day count: "I30" on 15 Jan gives 14 Feb, and "E10"
        ' moves to 1 Feb and adds 9, giving 10 Feb. Other letters return the default Date, and an
        ' empty term throws.
        Dim days As Double = payterm.Substring(1)
        Dim option1 As String = payterm.Substring(0, 1)

        Select Case option1

            Case "I"
                dueDate = invdate.AddDays(days)

            Case "E"
                Dim tmpDate As Date = invdate.AddMonths(1)
                Dim tmpDate2 As New Date(tmpDate.Year, tmpDate.Month, 1)
                dueDate = tmpDate2.AddDays(days - 1)

        End Select

        Return dueDate
    End Function
End Class
End Namespace
