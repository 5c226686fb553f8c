Imports Tests.IxleVoModules

Namespace IxleVoPLInvoices

    ''' <summary>The demo company's database, reset, and the PL invoices module as its definitions join it, licensed.</summary>
    Public Class InvoiceCompany
        Inherits ModuleCompany

        Public Sub New()
            MyBase.New("assembly://Prilelia.IxleVo.PLInvoice2/Prilelia.IxleVo.PLInvoice2/PLInvoiceObjects.xml")
            Licence.Licensed(True)
        End Sub
    End Class
End Namespace
