' Specialises the shared factory base for ISLInvoiceAPI; its only override gives the path of the
' XML object configuration.
Imports Prilelia.Excelerator.Enterprise.Common.Core
Imports Prilelia.IxleVo.Finance.Types.SL

Namespace SLInvoice

    ''' <summary>
    ''' Initialises Enterprise Excelerator SLInvoice factory
    ''' </summary>
    Public Class ExceleratorSLInvoiceFactory
        Inherits EnterpriseExceleratorFactoryBase(Of ISLInvoiceAPI)

        Protected Overrides ReadOnly Property AssemblyPath() As String
            Get
                ' The path is a fixed literal, so moving or renaming
                ' SLInvoiceObjectConfiguration.xml means changing this string too.
                Return "assembly://Prilelia.Excelerator.Enterprise.Clients/Prilelia.Excelerator.Enterprise.Clients/SLInvoiceObjectConfiguration.xml"
            End Get
        End Property
    End Class
End Namespace
