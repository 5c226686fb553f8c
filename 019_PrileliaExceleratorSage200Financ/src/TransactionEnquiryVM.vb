' View model for a dialog where the user picks a trader and then one or more of that trader's
' ledger transactions. A property-change subscription on SelectedTrader updates Trader and reloads
' Transactions through TransactionResultHandler. Grid selection changes copy the selected rows
' into SelectedItems and revalidate. OK and double-click both set Result to Ok and invoke
' CloseWindow, so CloseWindow must be assigned first. OK is enabled only while at least one
' transaction is selected.
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Wpf
Imports Prilelia.Wpf.Core
Imports Prilelia.Wpf.Enums
Imports C1.WPF.DataGrid
Imports Prilelia.Excelerator.UI.ViewModels
Imports System.ComponentModel
Imports System.Windows.Input
Imports System.Collections.ObjectModel
Imports System.Windows.Controls

Namespace Prilelia.Excelerator.Sage200.Finance
Public Class TransactionEnquiryVM
    Inherits ValidationWithAsyncViewModel
#Region "Commands"
    Public Property TraderSelectionChanged As ICommand
    Public Property TransactionsSelectionChanged As ICommand
    Public Property TransactionsMouseDoubleClick As ICommand

#End Region
#Region " Constructors "


    Public Sub New()
        If Not String.IsNullOrWhiteSpace(Trader) Then
            SelectedTrader = Traders.Where(Function(x) x.AccountReference = Trader)
        End If

        ' The can-execute check keeps OK disabled until a transaction is selected. The selection
        ' handler re-evaluates it through RaiseCanExecuteChanged.
        OKCommand = New RelayCommand(
            Sub(obj As Object)
                Result = MessageBoxWindowResult.Ok
                CloseWindow.Invoke()
            End Sub,
            Function(obj As Object)
                Return SelectedItems IsNot Nothing AndAlso SelectedItems.Any
            End Function)

        ' Each SelectedTrader change sets Trader to the account name, or Nothing when cleared, and
        ' then refreshes the name fields and transactions.
        PropertyChangedSubscription.Create(Me, NameOf(SelectedTrader),
            Sub()
                Me.Trader = SelectedTrader?.AccountName
                Me.ChangeTrader(SelectedTrader)
            End Sub)


        ' The command parameter must be the C1DataGrid itself, and every selected row must be a
        ' LedgerDTO or the cast throws. A fresh list is built on each change, so SelectedItems
        ' never shares the grid's collection.
        TransactionsSelectionChanged = New RelayCommand(
            Sub(obj As Object)
                _selectedItems = New List(Of LedgerDTO)
                Dim selectedTransactions = DirectCast(obj, C1DataGrid)
                For Each selectedItem In selectedTransactions.SelectedItems
                    Dim row = DirectCast(selectedItem, LedgerDTO)
                    _selectedItems.Add(row)
                Next
                ValidateSelectedTransactions()
                OKCommand.RaiseCanExecuteChanged()
            End Sub)
        TransactionsMouseDoubleClick = New RelayCommand(
            Sub(obj As Object)
                ' Has the same effect as OK, but needs its own guard because a double-click
                ' bypasses OK's can-execute check.
                If Not SelectedItems Is Nothing AndAlso SelectedItems.Count > 0 Then
                    Result = MessageBoxWindowResult.Ok
                    CloseWindow.Invoke()
                End If
            End Sub)

        ' Trader is still blank here, so this adds no selection error and the dialog opens without
        ' one.
        ValidateSelectedTransactions()

    End Sub

#End Region

    ''' <summary>
    ''' Clearing the trader blanks the name fields and leaves Transactions unchanged. A trader
    ''' instead gets a new Transactions collection filled from TransactionResultHandler for its
    ''' account reference.
    ''' </summary>
    Private Sub ChangeTrader(trader As TraderForBrowseDTO)
        If trader Is Nothing Then
            ShortName = String.Empty
            CustomerName = String.Empty
            ' Both branches reset the dropdown flag, and OnTextChanged sets it back to True.
            IsCustomerDropdown = False
            Return
        End If

        ShortName = trader.ShortName
        CustomerName = trader.AccountName
        IsCustomerDropdown = False
        ' Assigning a new collection raises one Transactions change; the added rows then notify
        ' through the ObservableCollection.
        Transactions = New ObservableCollection(Of LedgerDTO)
        For Each tran In TransactionResultHandler(trader.AccountReference)
            Transactions.Add(tran)
        Next
        ValidateSelectedTransactions()
    End Sub

    ''' <summary>
    ''' A missing selection counts only once a trader is set. For example, Trader "ABC" with nothing
    ''' selected gives one "You must select a transaction" result, while a blank Trader gives none.
    ''' The list is passed to AdjustStatusList under the SelectedItems key even when it is empty.
    ''' </summary>
    Private Sub ValidateSelectedTransactions()
        Dim validationReturn As List(Of ValidationResult) = New List(Of ValidationResult)
        If Not String.IsNullOrWhiteSpace(Trader) Then
            If SelectedItems Is Nothing OrElse SelectedItems.Count = 0 Then
                validationReturn.Add(New ValidationResult(False, "You must select a transaction"))
            End If
        End If

        Me.AdjustStatusList("SelectedItems", validationReturn)

    End Sub


    Private _trader As String
    ''' <summary>
    ''' Holds the chosen trader's account name, copied from SelectedTrader and validated as
    ''' mandatory by the base helper.
    ''' </summary>
    Property Trader As String
        Get
            Return _trader
        End Get
        Set(ByVal valueToUse As String)
            MyBase.SetAndValidateMandatoryString(valueToUse, _trader, "You must select a trader", "Trader")
        End Set
    End Property

    Private _selectedTrader As TraderForBrowseDTO
    Property SelectedTrader As TraderForBrowseDTO
        Set(ByVal valueToUse As TraderForBrowseDTO)
            ' This setter's change notification is what the constructor's
            ' PropertyChangedSubscription reacts to.
            MyBase.SetPropertyValue(valueToUse, _selectedTrader, NameOf(SelectedTrader))
        End Set
        Get
            Return _selectedTrader
        End Get
    End Property

    Private _shortName1 As String
    Property ShortName As String
        Get
            Return _shortName1
        End Get
        Set(ByVal value As String)
            MyBase.SetPropertyValue(value, _shortName1, NameOf(ShortName))
        End Set
    End Property

    Private _customerName1 As String
    Property CustomerName As String
        Get
            Return _customerName1
        End Get
        Set(ByVal value As String)
            MyBase.SetPropertyValue(value, _customerName1, NameOf(CustomerName))
        End Set
    End Property

    ''' <summary>
    ''' ChangeTrader calls it with an account reference and enumerates LedgerDTO rows from the
    ''' result, so it must be assigned before a trader is selected.
    ''' </summary>
    Property TransactionResultHandler As TransactionResult

    Private _traders As ObservableCollection(Of TraderForBrowseDTO)
    Property Traders As ObservableCollection(Of TraderForBrowseDTO)
        Get
            Return Me._traders
        End Get
        Set(ByVal value As ObservableCollection(Of TraderForBrowseDTO))
            Me._traders = value
            ' Notifies through the shared event-args cache with no equality check, so even
            ' reassigning the same collection raises a change.
            Me.RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.[Get](NameOf(Me.Traders)))
        End Set
    End Property
    Private _transactions As ObservableCollection(Of LedgerDTO)
    Property Transactions As ObservableCollection(Of LedgerDTO)
        Get
            Return Me._transactions
        End Get
        Set(ByVal value As ObservableCollection(Of LedgerDTO))
            Me._transactions = value
            Me.RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get(NameOf(Me.Transactions)))
        End Set
    End Property
    Private _selectedItems As List(Of LedgerDTO)

    ''' <summary>
    ''' Only the grid selection command replaces this list, and it stays Nothing until the first
    ''' selection change.
    ''' </summary>
    ReadOnly Property SelectedItems As List(Of LedgerDTO)
        Get
            Return _selectedItems
        End Get
    End Property
    Private _isMultiSelectionAllowed As Boolean
    Property IsMultiSelectionAllowed As Boolean
        Get
            Return _isMultiSelectionAllowed
        End Get
        Set(ByVal value As Boolean)
            Me.SetPropertyValue(value, Me._isMultiSelectionAllowed, NameOf(IsMultiSelectionAllowed))
        End Set
    End Property

    Private _isCustomerDropdown1 As Boolean
    Property IsCustomerDropdown As Boolean
        Get
            Return _isCustomerDropdown1
        End Get
        Set(ByVal value As Boolean)
            Me.SetPropertyValue(value, Me._isCustomerDropdown1, NameOf(IsCustomerDropdown))
        End Set
    End Property


    ''' <summary>
    ''' Any text change opens the customer dropdown, and ChangeTrader closes it again.
    ''' </summary>
    Private Sub OnTextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs)
        If IsCustomerDropdown = False Then
            IsCustomerDropdown = True
        End If
    End Sub
End Class
End Namespace
