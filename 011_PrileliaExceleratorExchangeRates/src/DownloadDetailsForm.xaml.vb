' A modal WPF dialog that collects the user's exchange-rate download choices. ShowForm stores the
' parameters, copies their lists and single-only flags into the hosted control, and then opens the
' dialog. The OK command is enabled only when CanExecuteOK finds a selection for each single-only
' field. Pressing OK runs InternalProcess, which saves the selections into the parameters'
' download ranges, records the clear option and sets the download flag. Afterwards, callers read
' the value ShowForm returns and DownloadProcess.
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.UI
Imports Prilelia.Wpf
Imports Prilelia.Wpf.ViewModels

''' <summary>
''' Dialog for choosing exchange rates to download. It returns the clear option saved when OK
''' was pressed.
''' </summary>
Public Class DownloadDetailsForm
    Inherits ButtonFormWithValidation(Of DownloadDetails)
    Private _parameters As Excelerator.DownloadParameters
    Private _downloadOption As Nullable(Of DownloadClearOption)

    ''' <summary>
    ''' Set to True only by InternalProcess and never reset, so a reused form keeps reporting True.
    ''' </summary>
    Private _downloadProcess As Boolean

    Public Sub New()
        MyBase.New()
        Dim model As New UI.ViewModels.ValidationViewModel()
        model.Buttons = Wpf.Enums.MessageBoxWindowButtons.OKCancel
        model.Caption = "Download Exchange Rates"
        ' CanExecuteOK decides whether OK is enabled, and InternalProcess runs when it is pressed.
        model.OKCommand = New RelayCommand(AddressOf InternalProcess, AddressOf CanExecuteOK)
        ViewModel = model
    End Sub

    Private Sub InternalProcess(obj As Object)
        ' Runs only on OK, which is enabled only when every required choice is present. Needs
        ' _parameters, which ShowForm sets before the dialog opens.
        _downloadOption = UserControlToShow.SaveSelections(_parameters.ExchangeRateDownloadRanges)
        _downloadProcess = True
        ' The clicked button is handed to the view model's handler only after the option and flag
        ' are stored.
        VMAsType(Of UI.ViewModels.ValidationViewModel)().ButtonClickHandler.Invoke(CType(obj, System.Windows.Controls.Button))
    End Sub
    Private Function CanExecuteOK(obj As Object) As Boolean
        ' The placeholder appears twice, so "year" yields "enter a year when the year range...".
        Dim errorMsg As String = "You must enter a {0} when the {0} range on the spreadsheet contains only one cell"

        Dim vm = VMAsType(Of UI.ViewModels.ValidationViewModel)()
        ' Reset on every call, so a message clears once its choice is supplied.
        vm.IsValid = True
        vm.ValidationText = ""

        ' The ElseIf chain reports only the first missing choice, checked in the order base, year,
        ' type, code.
        With UserControlToShow
            If (.SingleBaseOnly And String.IsNullOrWhiteSpace(.FromBaseCurrency.SelectedValue)) Then
                vm.ValidationText = String.Format(errorMsg, "base currency")
                vm.IsValid = False
            ElseIf (.SingleYearOnly And String.IsNullOrWhiteSpace(.FromYear.SelectedValue)) Then
                vm.ValidationText = String.Format(errorMsg, "year")
                vm.IsValid = False
            ElseIf (.SingleTypeOnly And String.IsNullOrWhiteSpace(.FromCurrencyType.SelectedValue)) Then
                vm.ValidationText = String.Format(errorMsg, "type")
                vm.IsValid = False
            ElseIf (.SingleCodeOnly And String.IsNullOrWhiteSpace(.FromCurrency.SelectedValue)) Then
                vm.ValidationText = String.Format(errorMsg, "currency code")
                vm.IsValid = False
            End If
        End With

        If Not vm.IsValid Then
            Return vm.IsValid
        End If

        Return vm.IsValid
    End Function
    Public Function ShowForm(parameters As Excelerator.DownloadParameters) As Nullable(Of DownloadClearOption)
        ' Must be set before ShowDialog, because OK reads
        ' _parameters.ExchangeRateDownloadRanges.
        _parameters = parameters

        ' These flags are the conditions CanExecuteOK tests.
        With UserControlToShow
            .CurrencyTypeList = parameters.CurrencyTypeList
            .CurrencyCodeList = parameters.CurrencyCodeList
            .CurrencyYearList = parameters.CurrencyYearList
            .SingleBaseOnly = parameters.SingleBaseOnly
            .SingleYearOnly = parameters.SingleYearOnly
            .SingleTypeOnly = parameters.SingleTypeOnly
            .SingleCodeOnly = parameters.SingleCodeOnly
            .LastPeriod = parameters.LastPeriod
        End With

        ShowDialog()

        ' Nothing if OK was not pressed before the dialog closed.
        Return _downloadOption
    End Function
    ''' <summary>
    ''' True once OK has been pressed.
    ''' </summary>
    Public ReadOnly Property DownloadProcess As Boolean
        Get
            Return _downloadProcess
        End Get
    End Property
End Class
