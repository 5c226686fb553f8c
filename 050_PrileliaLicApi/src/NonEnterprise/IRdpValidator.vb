' Contract with two Boolean checks: remote desktop session and virtual machine.
Namespace NonEnterprise
Public Interface IRdpValidator
    Function IsRemoteDesktop() As Boolean
    Function IsVirtualMachine() As Boolean
End Interface
End Namespace
