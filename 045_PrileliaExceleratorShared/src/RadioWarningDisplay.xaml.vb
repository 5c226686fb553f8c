' Three options for how a download treats existing data: clearing or appending.
Imports System.Windows
Imports Prilelia.DTO.Base

Namespace Prilelia.Excelerator.Shared
''' <summary>
''' Shows a warning DTO's description and sets the DTO as data context so the radio list can bind
''' its options. Each radio check raises ItemSelected with the list's current selection, and
''' GetSelectedItem reads that selection back later. Display must run before ErrorMessage is read,
''' because _warningDto is unset until then.
''' </summary>
Public Class RadioWarningDisplay

    Private _warningDto As WarningMessageDTO

    Public Event ItemSelected(item As WarningOption)


    Public Sub Display(ErrorMessageDTO As WarningMessageDTO)
        _warningDto = ErrorMessageDTO

        Me.DataContext = _warningDto

        tbkErrorMessage.Text = _warningDto.Description
    End Sub

    Public ReadOnly Property ErrorMessage As String
        Get
            Return _warningDto.Description
        End Get
    End Property

    Public Function GetSelectedItem() As WarningOption
        Return rdoWarnings.SelectedItem
    End Function

    Private Sub RadioButton_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        RaiseEvent ItemSelected(rdoWarnings.SelectedItem)
    End Sub
End Class
End Namespace
