''' <summary>
''' The stock item module's factory, as 137's module definition names it: the module's objects come
''' from its definitions, which import the server module's objects.
''' </summary>
Public Class ExceleratorFactory
    Inherits Prilelia.Excelerator.IxleVo.Standard.ExceleratorFactory

    Protected Overrides ReadOnly Property AssemblyPath As String
        Get
            Return "assembly://Prilelia.Excelerator.Stock/Prilelia.Excelerator.Stock/StockExceleratorObjects.xml"
        End Get
    End Property

End Class
