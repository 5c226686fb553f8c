Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security

Namespace Common.Service

    Public Class CertificateBypass

        ''' <summary>
        ''' Shared across the process, so only the first call to Initialise applies its config;
        ''' later calls do nothing, even with different settings.
        ''' </summary>
        Private Shared _initialised As Boolean = False

        Public Shared Sub Initialise(ByVal config As LicenceConfig)

            If (Not _initialised) Then

                ' The callback accepts every server certificate for all ServicePointManager
                ' connections in the process.
                If (config.IgnoreSslErrors) Then _
                    ServicePointManager.ServerCertificateValidationCallback = _
                        New RemoteCertificateValidationCallback(Function() True)

                _initialised = True

            End If

        End Sub

    End Class

End Namespace
