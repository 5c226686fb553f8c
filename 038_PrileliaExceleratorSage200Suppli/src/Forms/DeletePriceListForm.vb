Namespace Prilelia.Excelerator.Sage200.SupplierPriceList.Forms
''' <summary>
''' Hosts the WPF PriceListToDeleteControl inside an ElementHost so the selection grid can sit in
''' this Windows Forms dialog.
''' </summary>
Public Class DeletePriceListForm
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Bring up the form for price list deleting.
    ''' </summary>
    Public Overloads Sub ShowDelete(ByVal supplierPriceListAPI As Prilelia.Sage200.Finance.Types.PriceList.ISupplierPriceListAPI)
        'Set the supplier api in the control
        SavedResultControl1.SupplierPriceListAPI = supplierPriceListAPI
        'Set the label
        lblTitle.Text = "Select Price List Item(s) to delete..."
        ' The API is set first because ShowDialog is modal and blocks until the user closes the
        ' form.
        MyBase.ShowDialog()
    End Sub


End Class
End Namespace
