' Backs a dialog that picks posted journals to download, either by one journal number or by one
' transaction group. Two browse commands open an NLJournalsPostedDownload browse seeded with the
' current text. They copy the first selected row's Reference or TransactionGroup back into the
' matching property. Every setter of those two properties re-queries OKCommand, whose CanExecute
' is Validate, so OK is enabled only when exactly one field holds non-blank text. Whatever
' NLJournalsAPI holds when a browse command runs is handed to that browse.
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.Excelerator.UI.ViewModels
Imports Prilelia.Wpf.Async
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.Wpf.Enums
Imports Prilelia.Wpf
Public Class PostedJournalsDownloadVM
    Inherits ValidationWithAsyncViewModel

    Public Property NLJournalsAPI As INLJournalsAPI

    Dim _journalNo As String
    Dim _transactionGroup As String

    Public Sub New()
        ' Both browse commands return True from CanExecute, so they stay available whatever the
        ' field contents are.
        ListTransByGroupCommand = New RelayCommand(AddressOf GetTransactionsByGroup, Function() True)
        ListTransactionsCommand = New RelayCommand(AddressOf GetTransactions, Function() True)
        ' CanExecute here is Validate, so each re-query also rebuilds IsValid and the status list,
        ' not just the button state.
        OKCommand = New RelayCommand(Sub(o)
                                         Me.Result = MessageBoxWindowResult.OK
                                         CloseWindow.Invoke()
                                     End Sub,
                                     Function(o) Me.Validate)
    End Sub

    Private Sub GetTransactions(obj As Object)
        ' EnteredValue seeds the browse with the typed journal number, and single selection means
        ' only one row is expected back.
        Dim browse As New NLJournalsPostedDownload(IxleVo.ExceleratorBase.CreateBrowseParams()) With {.UseMultiSelection = False, .NLJournalsAPI = NLJournalsAPI, .EnteredValue = Me.JournalNo}
        browse.DisplayBrowse()

        ' When SelectedData is Nothing or empty, JournalNo keeps its current value.
        If Not browse.ItemSource.SelectedData Is Nothing AndAlso browse.ItemSource.SelectedData.Count > 0 Then
            ' DirectCast raises InvalidCastException if the collection is not an IList or its
            ' first item is not an NLJournalsPostedDownloadDTO.
            Me.JournalNo = DirectCast(DirectCast(browse.ItemSource.SelectedData, IList)(0), NLJournalsPostedDownloadDTO).Reference
        End If
    End Sub

    Private Sub GetTransactionsByGroup(obj As Object)
        ' Same browse as GetTransactions, but seeded with the group text and reading back
        ' TransactionGroup instead of Reference.
        Dim browse As New NLJournalsPostedDownload(IxleVo.ExceleratorBase.CreateBrowseParams()) With {.UseMultiSelection = False, .NLJournalsAPI = NLJournalsAPI, .EnteredValue = Me.TransactionGroup}
        browse.DisplayBrowse()

        If Not browse.ItemSource.SelectedData Is Nothing AndAlso browse.ItemSource.SelectedData.Count > 0 Then
            Me.TransactionGroup = DirectCast(DirectCast(browse.ItemSource.SelectedData, IList)(0), NLJournalsPostedDownloadDTO).TransactionGroup
        End If
    End Sub

    Public Property JournalNo As String
        Get
            Return _journalNo
        End Get
        Set(value As String)
            SetPropertyValue(value, _journalNo, NameOf(JournalNo))
            ' Changing one field can flip validity of the pair, so OK must be re-queried after
            ' each assignment.
            OKCommand.RaiseCanExecuteChanged()
        End Set
    End Property

    Public Property TransactionGroup As String
        Get
            Return _transactionGroup
        End Get
        Set
            SetPropertyValue(Value, _transactionGroup, NameOf(TransactionGroup))
            OKCommand.RaiseCanExecuteChanged()
        End Set
    End Property

    Public Property ListTransactionsCommand As IPrileliaCommand
        Get
            Return _listTransactionsCommand
        End Get
        Set(value As IPrileliaCommand)
            SetPropertyValue(value, _listTransactionsCommand, NameOf(ListTransactionsCommand))
        End Set
    End Property
    Public Property ListTransByGroupCommand As ICommand
        Get
            Return _listTransByGroupCommand
        End Get
        Set(value As ICommand)
            SetPropertyValue(value, _listTransByGroupCommand, NameOf(ListTransByGroupCommand))
        End Set
    End Property

    Private _listTransactionsCommand As IPrileliaCommand
    Private _listTransByGroupCommand As ICommand

    Private _reverseSign As Boolean

    Public Property ReverseSign As Boolean
        Get
            Return _reverseSign
        End Get
        Set(value As Boolean)
            SetPropertyValue(value, _reverseSign, NameOf(ReverseSign))
        End Set
    End Property

    Private _doDisplayDropdowns As Boolean

    Public Property DoDisplayDropdowns As Boolean
        Get
            Return _doDisplayDropdowns
        End Get
        Set(value As Boolean)
            SetPropertyValue(value, _doDisplayDropdowns, NameOf(DoDisplayDropdowns))
        End Set
    End Property

    ''' <summary>
    ''' For example, JournalNo "J1" with a blank group is valid, both filled is invalid, and both
    ''' empty or whitespace-only is invalid.
    ''' </summary>
    Private Function Validate() As Boolean

        Me.IsValid = True
        ' Clearing first removes any message left by an earlier call once the input becomes valid.
        Me.ClearStatusList()

        Dim ErrorMessage As String = String.Empty


        If Not String.IsNullOrWhiteSpace(Me.JournalNo) AndAlso Not String.IsNullOrWhiteSpace(Me.TransactionGroup) Then
            ErrorMessage = "You cannot enter a transaction group and a journal number."
            Me.IsValid = False
        ElseIf String.IsNullOrWhiteSpace(Me.JournalNo) AndAlso String.IsNullOrWhiteSpace(Me.TransactionGroup) Then
            ErrorMessage = "You must enter either a transaction group or a journal number."
            Me.IsValid = False
        End If

        If ErrorMessage <> String.Empty Then

            Dim er As New ValidationResult(False, ErrorMessage)
            Dim errorResults() As ValidationResult = {er}
            ' Both error cases are filed under the "JournalNo" key, even when the transaction
            ' group is the field at issue.
            Me.AdjustStatusList("JournalNo", errorResults)
        End If


        Return Me.IsValid
    End Function


End Class
