' Code-behind for a WPF control that only loads its markup.
Namespace Prilelia.Excelerator.Sage200.Finance.Controls
Public Class TransactionEnquiryControl
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
End Namespace
