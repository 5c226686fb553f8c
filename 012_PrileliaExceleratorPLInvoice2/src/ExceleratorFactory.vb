''' <summary>
''' The PL invoices module's factory: its objects come from PLInvoiceExceleratorObjects.xml.
''' </summary>
Public Class ExceleratorFactory
    Inherits Prilelia.Excelerator.IxleVo.Standard.ExceleratorFactory

    Protected Overrides ReadOnly Property AssemblyPath As String
        Get
            Return "assembly://Prilelia.Excelerator.PLInvoice2/Prilelia.Excelerator.PLInvoice2/PLInvoiceExceleratorObjects.xml"
        End Get
    End Property
End Class
