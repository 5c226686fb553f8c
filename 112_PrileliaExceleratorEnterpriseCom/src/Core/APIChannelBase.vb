' Supplies a channel base whose endpoint joins the service endpoint from the shared
' ApplicationDetail with a service object name chosen per subclass. Its client message inspector
' is the injected APIMessageInspector. APIChannel is the generic concrete form, and it takes the
' object name from its ServiceName property.
Imports System.ServiceModel
Imports Prilelia.Excelerator.Enterprise.Common.Service.Core

Namespace Core
    Public MustInherit Class APIChannelBase(Of T)
        Inherits ChannelBase(Of T)
        Implements IEEDetailsProviderHolder


        Private _APIMessageInspector As APIMessageInspector
        Public Property APIMessageInspector() As APIMessageInspector
            Get
                Return _APIMessageInspector
            End Get
            Set(value As APIMessageInspector)
                _APIMessageInspector = value
            End Set
        End Property

        Public Property EnterpriseExceleratorDetailsProvider As IEnterpriseExceleratorDetailsProvider Implements IEEDetailsProviderHolder.EnterpriseExceleratorDetailsProvider

        Protected MustOverride ReadOnly Property ServiceObject() As String

        Protected Overrides ReadOnly Property MessageInspector() As ServiceModel.Dispatcher.IClientMessageInspector
            Get
                Return APIMessageInspector
            End Get
        End Property

        Protected Overrides ReadOnly Property EndpointAddress() As String
            Get
                ' The two parts are joined with one slash, so Endpoint "svc" and ServiceObject
                ' "Orders" give "svc/Orders". EnterpriseExceleratorDetailsProvider and its
                ' ApplicationDetail must be set before this is read.
                Return EnterpriseExceleratorDetailsProvider.ApplicationDetail.ServiceDetails.Endpoint & "/" & ServiceObject
            End Get
        End Property
    End Class

    Public Class APIChannel(Of T)
        Inherits APIChannelBase(Of T)

        Protected Overrides ReadOnly Property ServiceObject() As String
            Get
                Return ServiceName
            End Get
        End Property

        Public Property ServiceName As String
    End Class
End Namespace
