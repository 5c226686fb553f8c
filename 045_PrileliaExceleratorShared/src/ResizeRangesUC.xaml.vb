' Exposes the DataContext as a typed ResizeRangesViewModel, so getting or setting ViewModel reads
' or replaces it.
Namespace Prilelia.Excelerator.[Shared]
Partial Public Class ResizeRangesUC

    Public Property ViewModel() As ResizeRangesViewModel
        Get
            Return DataContext
        End Get
        Set(value As ResizeRangesViewModel)
            DataContext = value
        End Set
    End Property
End Class
End Namespace
