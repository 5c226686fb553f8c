''' <summary>
''' The cost of sale codes module's factory: its objects come from CostOfSaleCodesExceleratorObjects.xml.
''' </summary>
Public Class ExceleratorFactory
    Inherits Prilelia.Excelerator.IxleVo.Standard.ExceleratorFactory

    Protected Overrides ReadOnly Property AssemblyPath As String
        Get
            Return "assembly://Prilelia.Excelerator.CostOfSaleCodes/Prilelia.Excelerator.CostOfSaleCodes/CostOfSaleCodesExceleratorObjects.xml"
        End Get
    End Property
End Class
