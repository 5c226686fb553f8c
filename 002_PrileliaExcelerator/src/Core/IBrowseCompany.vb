' Declares a single company browse whose result comes back as a string.
Namespace Prilelia.Excelerator.Core
Public Interface IBrowseCompany


    Function BrowseCompany() As String

End Interface
End Namespace
