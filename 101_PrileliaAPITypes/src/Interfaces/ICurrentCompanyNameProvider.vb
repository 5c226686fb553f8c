' Returns the name of the company currently in use as a string.
Namespace Interfaces
Public Interface ICurrentCompanyNameProvider
    Function GetCurrentCompanyName() As String
End Interface
End Namespace
