' Answers whether the process runs in a remote desktop session or on a virtual machine, using the
' SoftwareKey client validation classes. Each check is wrapped in a Lazy, so its object is built
' and validated only on the first query. The result is then reused for every later call on the
' same instance.
Imports com.softwarekey.Client.Licensing

Namespace NonEnterprise
    Public Class RdpValidator
        Implements IRdpValidator
        Private ReadOnly _remoteDesktopValidator As Lazy(Of RemoteSessionValidation)

        Private ReadOnly _virtualMachineValidator As Lazy(Of VirtualMachineValidation)

        Public Sub New()
            ' In the default Lazy mode this factory runs at most once, even when first calls
            ' happen concurrently. If Validate throws, that exception is cached and rethrown on
            ' every later read of Value.
            _remoteDesktopValidator = New Lazy(Of RemoteSessionValidation)(Function()
                                                                               Dim rsv As New RemoteSessionValidation
                                                                               rsv.Validate()
                                                                               Return rsv
                                                                           End Function)

            _virtualMachineValidator = New Lazy(Of VirtualMachineValidation)(Function()
                                                                                 Dim rsv As New VirtualMachineValidation
                                                                                 rsv.Validate()
                                                                                 Return rsv
                                                                             End Function)
        End Sub

        Public Function IsRemoteDesktop() As Boolean Implements IRdpValidator.IsRemoteDesktop
            Return _remoteDesktopValidator.Value.IsRemoteSession
        End Function

        Public Function IsVirtualMachine() As Boolean Implements IRdpValidator.IsVirtualMachine
            Return _virtualMachineValidator.Value.IsVirtual
        End Function

    End Class
End Namespace
