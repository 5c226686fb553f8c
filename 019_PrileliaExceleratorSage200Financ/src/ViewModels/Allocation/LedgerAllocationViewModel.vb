' Exposes an account, an optional cash amount and a list of allocation details as read-only
' properties, all fixed by the constructor.
Imports Prilelia.Excelerator.Sage200.Shared.Core

Namespace Prilelia.Excelerator.Sage200.Finance.ViewModels.Allocation
''' <summary>
''' The constraint admits AllocationDetailDTO or any subtype of it.
''' </summary>
Public Class LedgerAllocationViewModel(Of TDetail As Global.Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation.AllocationDetailDTO)
    Inherits ViewModelBase

    Public Sub New(account As String, cashAmount? As Decimal, allocations As List(Of TDetail))
        _account = account
        ' The list reference is stored as given, so later changes the caller makes to that list
        ' show through Allocations.
        _allocations = allocations
        _cashAmount = cashAmount
    End Sub

    ''' <summary>
    ''' Nothing when the caller passed no cash amount.
    ''' </summary>
    Private _cashAmount? As Decimal
    Public ReadOnly Property CashAmount() As Decimal?
        Get
            Return _cashAmount
        End Get
    End Property

    Private _account As String
    Public ReadOnly Property Account As String
        Get
            Return _account
        End Get
    End Property

    Private _allocations As List(Of TDetail)
    Public ReadOnly Property Allocations As List(Of TDetail)
        Get
            Return _allocations
        End Get
    End Property
End Class
End Namespace
