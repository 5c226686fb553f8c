' Specialises the shared factory base for IPriceListAPI; its only override gives the path of the
' XML object configuration.
Imports Prilelia.Excelerator.Enterprise.Common.Core
Imports Prilelia.IxleVo.Finance.Types.PriceList

Namespace PriceList

    ''' <summary>
    ''' Initialises Enterprise Excelerator Price List factory
    ''' </summary>
    Public Class ExceleratorPriceListFactory
        Inherits EnterpriseExceleratorFactoryBase(Of IPriceListAPI)

        Protected Overrides ReadOnly Property AssemblyPath() As String
            Get
                ' The path is a fixed literal, so moving or renaming
                ' PriceListObjectConfiguration.xml means changing this string too.
                Return "assembly://Prilelia.Excelerator.Enterprise.Clients/Prilelia.Excelerator.Enterprise.Clients/PriceListObjectConfiguration.xml"
            End Get
        End Property
    End Class
End Namespace
