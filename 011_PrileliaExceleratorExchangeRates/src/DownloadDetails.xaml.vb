' Dialog that gathers the from/to ranges for an exchange-rate download. The caller fills the list
' properties and Single flags before Loaded runs. Loaded then fills each picker, restores the
' previous choices from My.Settings and locks the To pickers the flags cover. SaveSelections
' orders or copies values into the given ExchangeRateDownloadRanges, saves them back to
' My.Settings for the next load, and returns the chosen clear option.
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.Shared.BrowseCore

Public Class DownloadDetails
    Event OKSelected()
    Event CancelSelected()

    ''' <summary>
    ''' These lists must be set before Loaded, which copies each into a new list for every picker
    ''' that uses it.
    ''' </summary>
    Public Property CurrencyTypeList As List(Of CurrencyTypeDTO)
    Public Property CurrencyCodeList As List(Of CurrencyCodeDTO)
    Public Property CurrencyYearList As List(Of String)
    ''' <summary>
    ''' Loaded offers periods "01" up to LastPeriod, capped at "17", then "A". With 13 the list is
    ''' "01".."13","A"; with 20 it stops at "17"; with zero or less only "A" is offered.
    ''' </summary>
    Public Property LastPeriod As Int16
    ''' <summary>
    ''' Each Single flag disables the matching To picker on load, and SaveSelections then copies the
    ''' From value into To.
    ''' </summary>
    Public Property SingleYearOnly As Boolean
    Public Property SingleCodeOnly As Boolean
    Public Property SingleBaseOnly As Boolean
    Public Property SingleTypeOnly As Boolean

    Private Sub DownloadDetails_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles MyBase.Loaded

        ' Clear-all is the default option on every load, whatever was chosen last time.
        ClearAll.IsChecked = True

        FromBaseCurrency.ItemsSource = New List(Of CurrencyCodeDTO)(CurrencyCodeList)
        ToBaseCurrency.ItemsSource = New List(Of CurrencyCodeDTO)(CurrencyCodeList)
        ToCurrency.ItemsSource = New List(Of CurrencyCodeDTO)(CurrencyCodeList)
        FromCurrency.ItemsSource = New List(Of CurrencyCodeDTO)(CurrencyCodeList)

        FromCurrencyType.ItemsSource = New List(Of CurrencyTypeDTO)(CurrencyTypeList)
        ToCurrencyType.ItemsSource = New List(Of CurrencyTypeDTO)(CurrencyTypeList)

        Dim _Periods As New List(Of String)
        For P As Int16 = 1 To LastPeriod
            If P < 18 Then
                _Periods.Add(P.ToString("00"))
            End If
        Next
        _Periods.Add("A")

        FromPeriod.ItemsSource = _Periods
        ToPeriod.ItemsSource = New List(Of String)(_Periods)

        FromYear.ItemsSource = New List(Of String)(CurrencyYearList)
        ToYear.ItemsSource = New List(Of String)(CurrencyYearList)

        ' Restores the values that SaveSelections stored, so the dialog reopens with the last
        ' range.
        FromBaseCurrency.SetDefault(My.Settings.DownloadFromBase)
        ToBaseCurrency.SetDefault(My.Settings.DownloadToBase)
        FromCurrency.SetDefault(My.Settings.DownloadFromCode)
        ToCurrency.SetDefault(My.Settings.DownloadToCode)
        FromCurrencyType.SetDefault(My.Settings.DownloadFromType)
        ToCurrencyType.SetDefault(My.Settings.DownloadToType)
        FromYear.SetDefault(My.Settings.DownloadFromYear)
        ToYear.SetDefault(My.Settings.DownloadToYear)
        FromPeriod.SetDefault(My.Settings.DownloadFromPeriod)
        ToPeriod.SetDefault(My.Settings.DownloadToPeriod)
        FromSpotDate.Text = My.Settings.DownloadFromSpotDate
        ToSpotDate.Text = My.Settings.DownloadToSpotDate

        ToBaseCurrency.IsEnabled = Not SingleBaseOnly
        ToCurrency.IsEnabled = Not SingleCodeOnly
        ToCurrencyType.IsEnabled = Not SingleTypeOnly
        ToYear.IsEnabled = Not SingleYearOnly

    End Sub

    Function SaveSelections(exchangeRateDownloadRanges As ExchangeRateDownloadRanges) As DownloadClearOption

        With exchangeRateDownloadRanges
            ' Puts the base currencies in compare order so FromBase sorts first. With From "USD"
            ' and To "EUR" the compare is not -1, so FromBase becomes "EUR" and ToBase "USD".
            ' Equal values take the Else branch with the same result.
            If String.Compare(CStr(FromBaseCurrency.SelectedValue), CStr(ToBaseCurrency.SelectedValue)) = -1 Then
                .FromBase = CStr(FromBaseCurrency.SelectedValue)
                .ToBase = CStr(ToBaseCurrency.SelectedValue)
            Else
                .FromBase = CStr(ToBaseCurrency.SelectedValue)
                .ToBase = CStr(FromBaseCurrency.SelectedValue)
            End If
            ' Runs after the ordering on purpose, so a single base always uses the From picker
            ' even if it sorted later.
            If SingleBaseOnly Then
                .FromBase = CStr(FromBaseCurrency.SelectedValue)
                .ToBase = .FromBase
            End If

            .FromCode = CStr(FromCurrency.SelectedValue)
            If SingleCodeOnly Then
                .ToCode = .FromCode
            Else
                .ToCode = CStr(ToCurrency.SelectedValue)
            End If

            ' Periods and spot dates are taken as picked, with no reordering.
            .FromPeriod = CStr(FromPeriod.SelectedValue)
            .ToPeriod = CStr(ToPeriod.SelectedValue)

            .FromType = CStr(FromCurrencyType.SelectedValue)
            If SingleTypeOnly Then
                .ToType = .FromType
            Else
                .ToType = CStr(ToCurrencyType.SelectedValue)
            End If

            .FromSpotDate = FromSpotDate.SelectedDate
            .ToSpotDate = ToSpotDate.SelectedDate

            .FromYear = CStr(FromYear.SelectedValue)
            If SingleYearOnly Then
                .ToYear = .FromYear
            Else
                .ToYear = CStr(ToYear.SelectedValue)
            End If
        End With

        Dim _ClearOption As DownloadClearOption
        ' IsChecked is nullable, and a null value counts as unchecked here. Clear-all wins, then
        ' append-from-current-row, and Append is the fallback when neither is checked.
        If ClearAll.IsChecked Then
            _ClearOption = DownloadClearOption.ClearAll
        ElseIf AppendFromCurrentRow.IsChecked Then
            _ClearOption = DownloadClearOption.AppendFromCurrent
        Else
            _ClearOption = DownloadClearOption.Append
        End If

        ' Saves the ordered or copied values, not the raw picks, so the next load shows what was
        ' actually used.
        My.Settings.DownloadFromBase = exchangeRateDownloadRanges.FromBase
        My.Settings.DownloadToBase = exchangeRateDownloadRanges.ToBase
        My.Settings.DownloadFromCode = exchangeRateDownloadRanges.FromCode
        My.Settings.DownloadToCode = exchangeRateDownloadRanges.ToCode
        My.Settings.DownloadFromType = exchangeRateDownloadRanges.FromType
        My.Settings.DownloadToType = exchangeRateDownloadRanges.ToType
        My.Settings.DownloadFromPeriod = exchangeRateDownloadRanges.FromPeriod
        My.Settings.DownloadToPeriod = exchangeRateDownloadRanges.ToPeriod
        My.Settings.DownloadFromSpotDate = exchangeRateDownloadRanges.FromSpotDate
        My.Settings.DownloadToSpotDate = exchangeRateDownloadRanges.ToSpotDate
        My.Settings.DownloadFromYear = exchangeRateDownloadRanges.FromYear
        My.Settings.DownloadToYear = exchangeRateDownloadRanges.ToYear
        My.Settings.Save()

        Return _ClearOption

    End Function

End Class
