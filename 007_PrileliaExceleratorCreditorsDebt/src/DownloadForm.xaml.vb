Imports Prilelia.Excelerator.UI
Imports Prilelia.IxleVo.Finance
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.Excelerator.UI.ViewModels
Imports Prilelia.Wpf.Enums
Imports System.Windows
Imports System.Windows.Media


Public Class DownloadForm
  Inherits ButtonFormWithValidation(Of DownloadControl)

  ' results of dialog box
  Public AgedParameters As AgedDebtorsParameters = Nothing
  Public ReadOnly Property OKSelected As Boolean

  Public Sub New()

    'Set up commands on the viewmodel
    Dim oVM As New ViewModels.ValidationViewModel With {.Buttons = MessageBoxWindowButtons.OKCancel, .Caption = "Download",
                                                        .OKCommand = New Wpf.RelayCommand(AddressOf ExecuteOK, AddressOf CanExecuteOK)}
    ' Set up the viewmodel for the view
    ViewModel = oVM

  End Sub

  ''' <summary>
  ''' Show form
  ''' </summary>
  ''' <typeparam name="TDTO">DTO for account being selected</typeparam>
  ''' <param name="moduleType">Module creating form</param>
  ''' <param name="browseApi">Access to API to get accounts</param>
  ''' <returns></returns>
  Friend Function ShowForm(Of TDTO As {New, Account.AccountDownloadDTO})(moduleType As ModuleType, browseApi As AgedCreditorsDebtors.IAgedDebtorsBrowseAPI) _
     As AgedDebtorsParameters

    Dim ctrl As DownloadControl = UserControlToShow
    UserControlToShow.ModuleType = moduleType
    ctrl.AgedDebtorsBrowseAPI = browseApi
    ctrl.LoadAccounts(Of TDTO)()
    ' ShowDialog blocks until the window closes, so the return value is whatever the dialog left
    ' in AgedParameters.
    ShowDialog()
    Return AgedParameters

  End Function

  Private Sub ExecuteOK(obj As Object)

    ' OKSelected becomes True only here. Closing the window any other way leaves it False.
    _OKSelected = True
    Me.Close()

  End Sub

  Private Function CanExecuteOK(obj As Object) As Boolean

    Dim VM = VMAsType(Of ViewModels.ValidationViewModel)()
    VM.IsValid = True

    AgedParameters = New AgedDebtorsParameters

    Populatevalues(AgedParameters)
    VM.ValidationText = String.Empty

    ' CanExecuteOK reruns whenever WPF requeries the command, so each run rebuilds AgedParameters
    ' and writes the user settings through PopulateValues. Debtors' period dates run in reverse
    ' order and creditors' in ascending order, as SetDefaultDates counts them; the reverse box
    ' swaps the two.
    If (UserControlToShow.ModuleType = ModuleType.DR) Xor UserControlToShow.chkReverseNormalDateOrder.IsChecked.Value Then
      ' Check period dates are in reverse order
      If ValidatePeriodDates(AgedParameters, True) = False Then
        VM.ValidationText = "Period dates should be in reverse order."
        AgedParameters = Nothing
        VM.IsValid = False
      End If
    ElseIf ValidatePeriodDates(AgedParameters, False) = False Then
      ' Check period dates are in acending order
      VM.ValidationText = "Period dates should be in ascending order."
      AgedParameters = Nothing
      VM.IsValid = False
    End If

    Return VM.IsValid

  End Function

  Private Sub PopulateValues(params As AgedDebtorsParameters)
    SaveForm()

    Dim control = UserControlToShow

    ' IsChecked is Nullable(Of Boolean), so it is compared to True. If neither radio button is
    ' checked, both retrospective fields keep the values AgedDebtorsParameters starts with.
    If control.rdbTodayDate.IsChecked = True Then
      params.UseRetrospectiveDate = False
      params.RetrospectiveDate = Today
    ElseIf control.rdbRetrospectinveDate.IsChecked = True Then
      params.UseRetrospectiveDate = True
      params.RetrospectiveDate = control.cldRetrospective.SelectedDate
    End If

    If control.rdbInvoiceDate.IsChecked = True Then
      params.UseInvoiceDate = True
    Else
      params.UseInvoiceDate = False
    End If
    ' Ascending period dates (creditors, or debtors with the reverse box) are aged by the DAO's
    ' ReverseOrderDate branch, descending ones by the other, as CanExecuteOK checks the order.
    params.ReverseOrderDate = Not ((control.ModuleType = ModuleType.DR) Xor control.chkReverseNormalDateOrder.IsChecked.Value)

    ' should only update the date if is selected
    With params
      ' An account not picked from its grid is the one its text box shows: the saved one, or empty
      ' when none is saved. A picked row also sets its text box, so with no start row picked both
      ' codes come from the text boxes.
      If control.grdStartAccounts.SelectedItem IsNot Nothing Then
        .StartAccount = CType(control.grdStartAccounts.SelectedItem, Account.AccountDownloadDTO).AccountCode
        If control.grdEndAccounts.SelectedItem IsNot Nothing Then
          .EndAccount = CType(control.grdEndAccounts.SelectedItem, Account.AccountDownloadDTO).AccountCode
        Else
          .EndAccount = control.txtEndAccount.Text
        End If
      Else
        .StartAccount = control.txtStartAccount.Text
        .EndAccount = control.txtEndAccount.Text
      End If

      ' A period left unselected keeps whatever PeriodDates already holds for that slot.
      If control.period1.SelectedDate.HasValue Then
        .PeriodDates(0) = control.period1.SelectedDate.Value
      End If
      If control.period2.SelectedDate.HasValue Then
        .PeriodDates(1) = control.period2.SelectedDate.Value
      End If
      If control.period3.SelectedDate.HasValue Then
        .PeriodDates(2) = control.period3.SelectedDate.Value
      End If
      If control.period4.SelectedDate.HasValue Then
        .PeriodDates(3) = control.period4.SelectedDate.Value
      End If
    End With

  End Sub

  Private Sub SaveForm()

    Dim control = UserControlToShow
    If control.grdStartAccounts.SelectedItem IsNot Nothing Then
      My.Settings.FromAccount = CType(control.grdStartAccounts.SelectedItem, Account.AccountDownloadDTO).AccountCode
    End If
    If control.grdEndAccounts.SelectedItem IsNot Nothing Then
      My.Settings.ToAccount = CType(control.grdEndAccounts.SelectedItem, Account.AccountDownloadDTO).AccountCode
    End If
    My.Settings.AsOfTodayDate = control.rdbTodayDate.IsChecked.Value
    My.Settings.UseRetrospectiveDate = control.rdbRetrospectinveDate.IsChecked.Value
    If control.cldRetrospective.SelectedDate.HasValue Then
      My.Settings.RetrospectiveDate = control.cldRetrospective.SelectedDate.Value
    End If
    My.Settings.IsInvoiceDate = control.rdbInvoiceDate.IsChecked.Value
    My.Settings.IsDueDate = control.rdbDueDate.IsChecked.Value

    If control.period1.SelectedDate.HasValue Then
      My.Settings.Period1 = control.period1.SelectedDate.Value
    End If
    If control.period2.SelectedDate.HasValue Then
      My.Settings.Period2 = control.period2.SelectedDate.Value
    End If
    If control.period3.SelectedDate.HasValue Then
      My.Settings.Period3 = control.period3.SelectedDate.Value
    End If
    If control.period4.SelectedDate.HasValue Then
      My.Settings.Period4 = control.period4.SelectedDate.Value
    End If
    My.Settings.UpdatePeriodDatesOnChange = control.chkUpdPeriodDates.IsChecked.Value
    My.Settings.ReverseNormalOrderDate = control.chkReverseNormalDateOrder.IsChecked.Value

  End Sub

  ''' <summary>
  ''' Check period dates case they have been entered in reverse order.
  ''' </summary>
  ''' <param name="adParams">Aged params with dates</param>
  ''' <param name="reverse">Is dates are in reverse order</param>
  ''' <returns></returns>
  Private Function ValidatePeriodDates(adParams As AgedDebtorsParameters, reverse As Boolean) As Boolean
    ' Comparing a Date to Nothing tests for Date.MinValue. When all four periods are unset, the
    ' order check passes.
    If (adParams.PeriodDates(0) = Nothing AndAlso adParams.PeriodDates(1) = Nothing AndAlso
      adParams.PeriodDates(2) = Nothing AndAlso adParams.PeriodDates(3) = Nothing) Then
      Return True
    End If

    ' The order is strict, and only the date part is compared. Two neighbours on the same day fail
    ' both the reverse and the ascending check. For example, days 90, 60, 30, 0 pass in reverse,
    ' and 90, 60, 60, 0 fail.
    If reverse Then
      If (adParams.PeriodDates(0).Date <= adParams.PeriodDates(1).Date OrElse
          adParams.PeriodDates(1).Date <= adParams.PeriodDates(2).Date OrElse
          adParams.PeriodDates(2).Date <= adParams.PeriodDates(3).Date) Then
        Return False
      End If
    Else
      If (adParams.PeriodDates(0).Date >= adParams.PeriodDates(1).Date OrElse
          adParams.PeriodDates(1).Date >= adParams.PeriodDates(2).Date OrElse
          adParams.PeriodDates(2).Date >= adParams.PeriodDates(3).Date) Then
        Return False
      End If
    End If

    Return True
  End Function

  Public Overrides Sub OnApplyTemplate()
    MyBase.OnApplyTemplate()
    ' Accent colours are built into this window's Resources only when the resource exists and is a
    ' SolidColorBrush.
    Dim appBrush = TryFindResource("AccentColorBrush")
    Dim accentBrush = TryCast(appBrush, SolidColorBrush)
    If accentBrush IsNot Nothing Then
      Wpf.Themes.Extensions.ColorExtension.CreateAccentColors(accentBrush.Color, Resources)
    End If
  End Sub

End Class
