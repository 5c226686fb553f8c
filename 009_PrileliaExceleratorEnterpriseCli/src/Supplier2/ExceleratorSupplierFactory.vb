' Specialises the shared factory base for ISupplierAPI; its only override gives the path of the
' XML object configuration.
Imports Prilelia.Excelerator.Enterprise.Common.Core
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace Supplier2

    ''' <summary>
    ''' Initialises Enterprise Excelerator Supplier factory
    ''' </summary>
    Public Class ExceleratorSupplierFactory
        Inherits EnterpriseExceleratorFactoryBase(Of ISupplierAPI)

        Protected Overrides ReadOnly Property AssemblyPath() As String
            Get
                ' The path is a fixed literal, so moving or renaming
                ' SupplierObjectConfiguration.xml means changing this string too.
                Return "assembly://Prilelia.Excelerator.Enterprise.Clients/Prilelia.Excelerator.Enterprise.Clients/SupplierObjectConfiguration.xml"
            End Get
        End Property
    End Class
End Namespace
