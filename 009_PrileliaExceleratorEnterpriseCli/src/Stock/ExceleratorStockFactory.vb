' Specialises the shared factory base for IStockAPI; its only override gives the path of the XML
' object configuration.
Imports Prilelia.Excelerator.Enterprise.Common.Core
Imports Prilelia.IxleVo.Distribution.Types

Namespace Stock

    ''' <summary>
    ''' Initialises Enterprise Excelerator Stock factory
    ''' </summary>
    Public Class ExceleratorStockFactory
        Inherits EnterpriseExceleratorFactoryBase(Of IStockAPI)

        Protected Overrides ReadOnly Property AssemblyPath() As String
            Get
                ' The path is a fixed literal, so moving or renaming StockObjectConfiguration.xml
                ' means changing this string too.
                Return "assembly://Prilelia.Excelerator.Enterprise.Clients/Prilelia.Excelerator.Enterprise.Clients/StockObjectConfiguration.xml"
            End Get
        End Property
    End Class
End Namespace
