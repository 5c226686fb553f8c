Imports Tests.IxleVoModules

Namespace IxleVoSLInvoices

    ''' <summary>The demo company's database, reset, and the SL invoices module as its definitions join it, licensed.</summary>
    Public Class InvoiceCompany
        Inherits ModuleCompany

        Public Sub New()
            MyBase.New("assembly://Prilelia.IxleVo.SLInvoice2/Prilelia.IxleVo.SLInvoice2/SLInvoiceObjects.xml")
            Licence.Licensed(True)
        End Sub
    End Class
End Namespace
