''' <summary>
''' AutoDual exposes these public fields to COM clients through a dual interface.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class COMErrorMessage
    Public MessageID As String
    Public Description As String
End Class
