' Exposes the control's DataContext as a typed CopySheetViewModel, so getting or setting ViewModel
' reads or replaces it directly.
Namespace Prilelia.Excelerator.[Shared]
Partial Public Class CopySheetUC
    Public Property ViewModel() As CopySheetViewModel
        Get
            Return DataContext
        End Get
        Set(value As CopySheetViewModel)
            DataContext = value
        End Set
    End Property
End Class
End Namespace
