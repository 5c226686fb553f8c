' Builds the outgoing token header from the stored header plus the current company and application
' supplied by a details provider. It replaces the base inspector's send logic.
Imports System.Runtime.InteropServices
Imports System.ServiceModel.Channels
Imports Prilelia.Enterprise.Types.Core

Namespace Service.Core

    ''' <summary>
    ''' Message inspector which adds token information to outgoing WCF
    ''' messages.
    ''' </summary>
    Public Class APIMessageInspector
        Inherits MessageInspector

        Public Property EnterpriseExceleratorDetailsProvider As Excelerator.Enterprise.Common.Core.IEnterpriseExceleratorDetailsProvider

        Private _header As WCFSoapHeader

        ''' <summary>
        ''' Unlike the base version, this always attaches a header, so the details provider must be
        ''' set and a stored header must exist before any request.
        ''' </summary>
        Public Overrides Function BeforeSendRequest(ByRef request As System.ServiceModel.Channels.Message, channel As System.ServiceModel.IClientChannel) As Object
            If EnterpriseExceleratorDetailsProvider Is Nothing Then _
                Throw New SystemException("APIMessageInspector:EnterpriseExceleratorDetailsProvider is null")

            request.Headers.Add(MessageHeader.CreateHeader("PrileliaToken", "http://www.vendor.example", GetHeader()))

            Return Nothing
        End Function

        Private Function GetHeader() As WCFSoapHeader
            Dim token As WCFSoapHeader = MessageHeaderProvider.GetHeader()
            ' User name, password and application name are copied only on first use, so later
            ' changes to them in the stored header are not picked up. The token and company are
            ' refreshed on every request.
            If _header Is Nothing Then
                _header = New WCFSoapHeader
                _header.Password = token.Password
                _header.UserName = token.UserName
                _header.ApplicationName = If(EnterpriseExceleratorDetailsProvider.ApplicationDetail Is Nothing, String.Empty, EnterpriseExceleratorDetailsProvider.ApplicationDetail.Name)
            End If
            _header.Token = token.Token
            token = Nothing
            _header.CurrentCompany = EnterpriseExceleratorDetailsProvider.CurrentCompany
            Return _header
        End Function

    End Class

End Namespace
