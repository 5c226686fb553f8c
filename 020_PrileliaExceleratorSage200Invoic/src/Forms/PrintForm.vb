' A Windows Forms dialog that hosts PrintControl. ShowPrint passes the API and the form's invoices
' to the control, builds its grid and then shows the form modally. The invoices field must be set
' before ShowPrint is called.
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Types.SalesOrder

Namespace Prilelia.Excelerator.Sage200.Invoicing.Forms
    Public Class PrintForm

        Public invoices As IEnumerable(Of SalesOrderDTOBase)

        Public Sub New()
            MyBase.New()
            ' This call is required by the Windows Form Designer.
            InitializeComponent()
        End Sub

        Public Sub ShowPrint(ByVal proxy As ISalesOrderAPI)
            PrintControl1.SalesOrderAPI = proxy
            PrintControl1.invoices = Me.invoices
            PrintControl1.BoundGrid()
            lblTitle.Text = "Select documents(s) to Print..."
            ' Blocks until the control closes the form, either through Cancel or by the user
            ' closing it.
            MyBase.ShowDialog()
        End Sub

    End Class

End Namespace
