' Lists the discontinued range names recorded in a shared IRangeGroupStatus so the user can delete
' them from the workbook through ISpreadsheetAPI. DiscontinuedPropertyView adds replacement and
' notes text to each row. The view model builds those rows the first time Ranges is read. Deleting
' removes the checked names from both the workbook and the shared status list, then rebuilds the
' rows from what remains, which keeps the status list and the displayed rows in step.
Imports Prilelia.Excelerator.Interfaces
Imports System.ComponentModel
Imports Prilelia.Wpf.Models
Imports Prilelia.Wpf
Imports System.Windows.Input
Imports Prilelia.API.Types

Namespace Prilelia.Excelerator.[Shared].UserControls
''' <summary>
''' One discontinued range shown as a row; the setters raise change notifications so edits to the
''' replacement or notes refresh the bound cells.
''' </summary>
Public Class DiscontinuedPropertyView
    Inherits Prilelia.Excelerator.UI.ViewModels.RangeNameDTO

    Private _replacedWith As String
    Public Property ReplacedWith As String
        Get
            Return _replacedWith
        End Get
        Set(value As String)
            _replacedWith = value
            OnPropertyChanged("ReplacedWith")
        End Set
    End Property

    Private _notes As String
    Public Property Notes As String
        Get
            Return _notes
        End Get
        Set(value As String)
            _notes = value
            OnPropertyChanged("Notes")
        End Set
    End Property

End Class

Public Class DiscontinuedRangeNamesViewModel
    Inherits BaseViewModel

    Private _rangeGroupStatus As IRangeGroupStatus
    Private _spreadSheetAPI As Prilelia.Excelerator.Interfaces.ISpreadsheetAPI

    ''' <summary>
    ''' Both flags read the field rather than Ranges, so until Ranges is first read IsEnabled is
    ''' False and ShowMessage is True; BindRanges raises both names after each rebuild.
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

    Public Sub New(
                   rangeGroupStatus As Prilelia.Excelerator.Interfaces.IRangeGroupStatus,
                   spreadSheetAPI As Prilelia.Excelerator.Interfaces.ISpreadsheetAPI)
        _rangeGroupStatus = rangeGroupStatus
        _spreadSheetAPI = spreadSheetAPI
    End Sub

    ''' <summary>
    ''' The old list is cleared and announced before the new one is assigned, so a bound view drops
    ''' the old rows first. Each row comes from one entry of DiscontinuedPropertiesFound and starts
    ''' checked, so rows the user unchecked come back checked after any rebuild.
    ''' </summary>
    Private Sub BindRanges()

        If _ranges IsNot Nothing Then
            _ranges.Clear()
            OnPropertyChanged("Ranges")
            OnPropertyChanged("ReplacedWith")
        End If

        _ranges = _rangeGroupStatus.DiscontinuedPropertiesFound.Select(Function(r)
                                                                           Return New DiscontinuedPropertyView() With {.RangeName = r.PropertyName,
                                                                               .ReplacedWith = r.ReplaceWith,
                                                                           .Notes = r.Notes,
                                                                           .IsSelected = True}
                                                                       End Function).ToList

        OnPropertyChanged("Ranges")
        OnPropertyChanged("ReplacedWith")
        OnPropertyChanged("IsEnabled")
        OnPropertyChanged("ShowMessage")

    End Sub


    Public ReadOnly Property HeadingText As String
        Get
            Return "The following discontinued ranges were found on the worksheet.  If they have been replaced with an alternative range it is shown.  You should delete the discontinued ranges and replace with the new range if there is one." + vbCrLf +
                "Prilelia apologises for the inconvenience"
        End Get
    End Property
    Private _ranges As List(Of DiscontinuedPropertyView)
    Public Property Ranges As List(Of DiscontinuedPropertyView)
        Get
            ' The first read triggers BindRanges, so rows load when the view first binds rather
            ' than in the constructor.
            If _ranges Is Nothing Then
                BindRanges()
            End If

            Return _ranges
        End Get
        Set(value As List(Of DiscontinuedPropertyView))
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
    ''' Example: with A, B and C found and B unchecked, one DeleteRanges call removes A and C from
    ''' the workbook. They are then removed from DiscontinuedPropertiesFound by matching
    ''' PropertyName, and the rebuild shows only B, checked again.
    ''' </summary>
    Private Sub DoDelete()
        'Get a list of checked ranges in the list
        Dim rangesToDelete = _ranges.Where(Function(x) x.IsSelected).Select(Function(x) x.RangeName).ToList

        _spreadSheetAPI.DeleteRanges(rangesToDelete)

        'Remove discontinued properties from the list of discontinued properties. 
        _rangeGroupStatus.DiscontinuedPropertiesFound.RemoveAll(Function(x) rangesToDelete.Contains(x.PropertyName))

        'Update View
        BindRanges()

        ' The message appears on every delete, even when no row was checked.
        CustomMessage.ShowMessage("Save the workbook to not see this message again.", "Save workbook", Windows.Forms.MessageBoxIcon.Information,
                                  Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxDefaultButton.Button1)


    End Sub


End Class
End Namespace
