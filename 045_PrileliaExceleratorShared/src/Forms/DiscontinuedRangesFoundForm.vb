' A form that hosts the DiscontinuedRangesFound control. Callers give it its data through
' SetUserControl, which wraps the range group status and spreadsheet API in a view model.
Imports Prilelia.Excelerator.Shared.UserControls
Imports Prilelia.Excelerator.Interfaces

Namespace Prilelia.Excelerator.Shared.Forms
Public Class DiscontinuedRangesFoundForm
    Inherits Prilelia.Excelerator.Forms.ExceleratorBaseForm
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Public Sub SetUserControl(rangeGroupStatus As IRangeGroupStatus, spreadSheetAPI As Prilelia.Excelerator.Interfaces.ISpreadsheetAPI)

        Dim viewModel = New DiscontinuedRangeNamesViewModel(rangeGroupStatus, spreadSheetAPI)

        ' Until SetUserControl runs, the hosted control has no DataContext, so its bindings have
        ' nothing to read.
        DiscontinuedRangesFound1.DataContext = viewModel
    End Sub

    Private Sub ElementHost1_ChildChanged(sender As Object, e As System.Windows.Forms.Integration.ChildChangedEventArgs) Handles ElementHost1.ChildChanged

    End Sub
End Class
End Namespace
