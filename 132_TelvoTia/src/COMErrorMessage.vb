' Carries a message ID and description, exposed to COM through an AutoDual class interface.
Imports System.Runtime.InteropServices

<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class COMErrorMessage
    Public MessageID As String
    Public Description As String
End Class
