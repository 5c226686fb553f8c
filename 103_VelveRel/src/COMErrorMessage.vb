' Carries an error's message ID and description to COM clients.
Imports System.Runtime.InteropServices

''' <summary>
''' AutoDual exposes both late-bound and early-bound access from COM.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class COMErrorMessage
    Public MessageID As String
    Public Description As String
End Class
