' Collects the inputs for an aged creditors or debtors download: a start and end account, an as-of
' date (today or a retrospective date), invoice or due date basis, and four period start dates.
' Setting ModuleType changes the period caption, selects which account list LoadAccounts fetches
' and decides which direction SetDefaultDates moves the periods. LoadAccounts needs
' AgedDebtorsBrowseAPI and ModuleType set first, because it casts the API and branches on the
' module. Controls are restored from My.Settings on load, and the checkbox, radio and date
' handlers recompute the periods.
Imports C1.WPF.DataGrid
Imports C1.WPF
Imports System.Windows
Imports System.Windows.Controls
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Finance.Types.AgedCreditorsDebtors
Imports Prilelia.IxleVo.Finance.Types

Public Class DownloadControl
    Public Property AgedDebtorsBrowseAPI As IAgedDebtorsBrowseAPI
    Private _moduleType As ModuleType
    Public Property ModuleType As ModuleType
        Get
            Return _moduleType
        End Get
        Set(value As ModuleType)
            _moduleType = value
            ' Only CR gets the ascending caption; any other module value falls to the reverse
            ' caption.
            If _moduleType = ModuleType.CR Then
                txtPeriodDates.Text = "Period Start Dates in ascending order"

            Else
                txtPeriodDates.Text = "Period Start Dates in reverse order"

            End If
        End Set
    End Property

    ''' <summary>
    ''' Only CR and DR fetch a list; the supplier or customer result is used as a sequence of T.
    ''' </summary>
    Friend Sub LoadAccounts(Of T As Account.AccountDownloadDTO)()
        Dim accounts As IEnumerable(Of T) = Nothing
        If Me.ModuleType = ModuleType.CR Then
            accounts = CType(AgedDebtorsBrowseAPI, IFinanceBrowseAPI).GetSuppliers()

        ElseIf Me.ModuleType = ModuleType.DR Then
            accounts = CType(AgedDebtorsBrowseAPI, IFinanceBrowseAPI).GetCustomers()
        End If

        ' Sorting by account code gives both dropdown grids the same code order; ToList fixes the
        ' sorted result once.
        accounts = accounts.OrderBy(Function(x) x.AccountCode).ToList()

        grdStartAccounts.ItemsSource = accounts
        ' Copying into a separate array gives the end grid its own list of the same items, not the
        ' collection the start grid is bound to. With zero accounts the bounds are 0 to -1, which
        ' makes an empty array.
        Dim objects(0 To accounts.Count - 1) As T
        Try
            accounts.ToList.CopyTo(objects)
        Catch ex As Exception
            'Do nothing
        End Try

        grdEndAccounts.ItemsSource = objects.ToList()

        ' Resets the date options to today and invoice date every time accounts are loaded.
        rdbTodayDate.IsChecked = True
        rdbInvoiceDate.IsChecked = True
    End Sub

    Private Sub SetDefaultDates()
        Dim retrospectiveDate As DateTime

        ' Periods are recomputed only while the update box is ticked; otherwise they keep their
        ' current values.
        If chkUpdPeriodDates.IsChecked Then
            If rdbRetrospectinveDate.IsChecked Then
                ' Fills in today when the retrospective option has no date yet, so reading Value
                ' on the next line cannot fail.
                If Not cldRetrospective.SelectedDate.HasValue Then
                    cldRetrospective.SelectedDate = Now.Date
                End If
                retrospectiveDate = cldRetrospective.SelectedDate.Value
            Else
                retrospectiveDate = Now.Date
            End If

            ' Periods step forward for CR with normal order or DR with reversed order. For
            ' example, base date D gives D+30, D+60, D+90, D+120; every other case gives D-30,
            ' D-60, D-90, D-120.
            If (Me.ModuleType = ModuleType.CR AndAlso chkReverseNormalDateOrder.IsChecked = False) OrElse (Me.ModuleType = ModuleType.DR AndAlso chkReverseNormalDateOrder.IsChecked = True) Then
                period1.SelectedDate = retrospectiveDate.AddDays(30)
                period2.SelectedDate = retrospectiveDate.AddDays(60)
                period3.SelectedDate = retrospectiveDate.AddDays(90)
                period4.SelectedDate = retrospectiveDate.AddDays(120)

            Else
                period1.SelectedDate = retrospectiveDate.AddDays(-30)
                period2.SelectedDate = retrospectiveDate.AddDays(-60)
                period3.SelectedDate = retrospectiveDate.AddDays(-90)
                period4.SelectedDate = retrospectiveDate.AddDays(-120)
            End If
        End If
    End Sub

    Private Sub OnEndAccountSelectionChanged(sender As Object, e As DataGridSelectionChangedEventArgs)
        drpEndAccount.IsDropDownOpen = False
        ' Picking a row writes its account code into the text box and closes the dropdown.
        txtEndAccount.Text = CType(grdEndAccounts.SelectedItem, Account.AccountDownloadDTO).AccountCode
    End Sub

    Private Sub OnStartAccountSelectionChanged(sender As Object, e As DataGridSelectionChangedEventArgs)
        drpStartAccount.IsDropDownOpen = False
        txtStartAccount.Text = CType(grdStartAccounts.SelectedItem, Account.AccountDownloadDTO).AccountCode
    End Sub

    ' CheckBox updated event.
    Private Sub OnChecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        SetDefaultDates()
    End Sub

    Private Sub OnRetrospectiveSelected(sender As Object, e As RoutedEventArgs)
        ' The calendar can be edited only while the retrospective option is selected.
        cldRetrospective.IsEnabled = rdbRetrospectinveDate.IsChecked.Value
        SetDefaultDates()
    End Sub

    Private Sub OnDateChanged(sender As Object, e As SelectionChangedEventArgs)
        SetDefaultDates()
    End Sub

    Private Sub OnLostFocusAcc(sender As Object, e As RoutedEventArgs)
        ' Focus leaving a dropdown itself is ignored; focus leaving any other sender closes
        ' whichever account dropdowns are open.
        If TypeOf sender Is C1DropDown Then Return

        If drpStartAccount.IsDropDownOpen Then
            drpStartAccount.IsDropDownOpen = False
        End If
        If drpEndAccount.IsDropDownOpen Then
            drpEndAccount.IsDropDownOpen = False
        End If
    End Sub

    ''' <summary>
    ''' Restores every option and period date from the saved application settings.
    ''' </summary>
    Private Sub DownloadControl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        txtStartAccount.Text = My.Settings.FromAccount
        txtEndAccount.Text = My.Settings.ToAccount
        rdbTodayDate.IsChecked = My.Settings.AsOfTodayDate
        rdbRetrospectinveDate.IsChecked = My.Settings.UseRetrospectiveDate
        cldRetrospective.SelectedDate = My.Settings.RetrospectiveDate
        rdbInvoiceDate.IsChecked = My.Settings.IsInvoiceDate
        rdbDueDate.IsChecked = My.Settings.IsDueDate
        period1.SelectedDate = My.Settings.Period1
        period2.SelectedDate = My.Settings.Period2
        period3.SelectedDate = My.Settings.Period3
        period4.SelectedDate = My.Settings.Period4
        chkUpdPeriodDates.IsChecked = My.Settings.UpdatePeriodDatesOnChange
        chkReverseNormalDateOrder.IsChecked = My.Settings.ReverseNormalOrderDate
    End Sub

End Class
