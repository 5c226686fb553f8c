' Lists the workbook's unused range names, all checked, and deletes the checked ones through
' ISpreadsheetAPI. Rows load on the first read of Ranges. After a delete the list is rebuilt by
' querying the API again, so it reflects the workbook rather than the previous rows.
Imports Prilelia.Excelerator.Interfaces
Imports System.ComponentModel
Imports Prilelia.Wpf.Models
Imports Prilelia.Wpf
Imports System.Windows.Input

Namespace Prilelia.Excelerator.[Shared].UserControls
Public Class RangeNamesViewModel
    Inherits BaseViewModel

    Private _spreadSheetAPI As Prilelia.Excelerator.Interfaces.ISpreadsheetAPI

    ''' <summary>
    ''' Until Ranges is first read, _ranges is Nothing, so IsEnabled is False and ShowMessage is
    ''' True.
    ''' </summary>
    Public ReadOnly Property IsEnabled As Boolean
        Get
            Return _ranges IsNot Nothing AndAlso _ranges.Count > 0
        End Get
    End Property

    Public ReadOnly Property ShowMessage As Boolean
        Get
            Return _ranges Is Nothing OrElse _ranges.Count = 0
        End Get
    End Property

    Public Sub New(spreadSheetAPI As Prilelia.Excelerator.Interfaces.ISpreadsheetAPI)
        _spreadSheetAPI = spreadSheetAPI
    End Sub

    ''' <summary>
    ''' Each name from GetUnusedRanges becomes one checked row; the old list is cleared and
    ''' announced first so a bound view drops its rows before the new list arrives.
    ''' </summary>
    Private Sub BindRanges()
        If _ranges IsNot Nothing Then
            _ranges.Clear()
            OnPropertyChanged("Ranges")
        End If

        _ranges = _spreadSheetAPI.GetUnusedRanges().Select(Function(r)
                                                               Return New Prilelia.Excelerator.UI.ViewModels.RangeNameDTO() With {.RangeName = r, .IsSelected = True}
                                                           End Function).ToList

        OnPropertyChanged("Ranges")
        OnPropertyChanged("IsEnabled")
        OnPropertyChanged("ShowMessage")

    End Sub

    Private _ranges As List(Of Prilelia.Excelerator.UI.ViewModels.RangeNameDTO)
    Public Property Ranges As List(Of Prilelia.Excelerator.UI.ViewModels.RangeNameDTO)
        Get
            If _ranges Is Nothing Then
                BindRanges()
            End If

            Return _ranges
        End Get
        Set(value As List(Of Prilelia.Excelerator.UI.ViewModels.RangeNameDTO))
            _ranges = value

            OnPropertyChanged("Ranges")
        End Set
    End Property

    Private _deleteCommand As ICommand

    Public ReadOnly Property DeleteCommand As ICommand
        Get
            If _deleteCommand Is Nothing Then
                _deleteCommand = New RelayCommand(AddressOf DoDelete)
            End If

            Return _deleteCommand
        End Get
    End Property

    ''' <summary>
    ''' Each checked name gets its own DeleteRange call. Example: with X and Y listed and only X
    ''' checked, X is deleted, and the rebuild then shows whatever GetUnusedRanges now returns.
    ''' </summary>
    Private Sub DoDelete()

        For Each rangeName In _ranges
            If rangeName.IsSelected Then
                _spreadSheetAPI.DeleteRange(rangeName.RangeName, Nothing)
            End If
        Next

        'Update View
        BindRanges()

    End Sub


End Class
End Namespace
