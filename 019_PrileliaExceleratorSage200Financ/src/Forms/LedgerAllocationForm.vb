' Opens a modal dialog for choosing items to allocate, with the allocation control bound to the
' given view model. ShowAllocate returns only after the dialog closes.
Imports Prilelia.Excelerator.Shared.UserControls
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.Forms

Namespace Prilelia.Excelerator.Sage200.Finance.Forms
Public Class LedgerAllocationForm
    Public Sub ShowAllocate(ByVal allocationViewModel As ViewModelBase)
        
        AllocationControl.DataContext = allocationViewModel
        lblTitle.Text = "Select items to allocate..."
        Me.ShowDialog()
        
    End Sub
End Class
End Namespace
