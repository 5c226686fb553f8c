Imports Prilelia.Excelerator.Enterprise.Common.Core
Imports Prilelia.IxleVo.Distribution.Types

Namespace POReceipts

    ''' <summary>
    ''' Initialises Enterprise Excelerator POReceipts factory
    ''' </summary>
    Public Class ExceleratorPOReceiptsFactory
        Inherits EnterpriseExceleratorFactoryBase(Of IPOReceiptsAPI)

        ''' <summary>
        ''' Overrides the base factory's configuration location so that this POReceipts factory,
        ''' typed to IPOReceiptsAPI, points at its own XML object configuration.
        ''' </summary>
        Protected Overrides ReadOnly Property AssemblyPath() As String
            Get
                Return "assembly://Prilelia.Excelerator.Enterprise.Clients/Prilelia.Excelerator.Enterprise.Clients/POReceiptsObjectConfiguration.xml"
            End Get
        End Property
    End Class
End Namespace
