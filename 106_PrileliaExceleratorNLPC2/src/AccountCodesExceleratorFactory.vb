''' <summary>
''' The account code module's factory, as 137's module definition names it: the module's objects come
''' from its definitions, which import the server module's objects.
''' </summary>
Public Class AccountCodesExceleratorFactory
    Inherits Prilelia.Excelerator.IxleVo.Standard.ExceleratorFactory

    Protected Overrides ReadOnly Property AssemblyPath As String
        Get
            Return "assembly://Prilelia.Excelerator.NLPC2/Prilelia.Excelerator.NLPC2/AccountCodesExceleratorObjects.xml"
        End Get
    End Property

End Class
