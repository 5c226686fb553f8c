Imports Tests.IxleVoModules

Namespace IxleVoExchangeRates

    ''' <summary>The demo company's database, reset, and the exchange rates module as its definitions join it, licensed.</summary>
    Public Class RatesCompany
        Inherits ModuleCompany

        Public Sub New()
            MyBase.New("assembly://Prilelia.IxleVo.ExchangeRates/Prilelia.IxleVo.ExchangeRates/ExchangeRatesObjects.xml")
            Licence.Licensed(True)
        End Sub
    End Class
End Namespace
