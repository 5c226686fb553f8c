''' <summary>
''' The exchange rates module's factory: its objects come from ExchangeRatesExceleratorObjects.xml.
''' </summary>
Public Class ExceleratorFactory
    Inherits Prilelia.Excelerator.IxleVo.Standard.ExceleratorFactory

    Protected Overrides ReadOnly Property AssemblyPath As String
        Get
            Return "assembly://Prilelia.Excelerator.ExchangeRates/Prilelia.Excelerator.ExchangeRates/ExchangeRatesExceleratorObjects.xml"
        End Get
    End Property
End Class
