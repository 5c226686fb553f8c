' Gives the current company name by a direct call, or by a GetCompany event whose ByRef argument
' lets handlers set the name the raiser receives.
Namespace Prilelia.Excelerator.Interfaces
Public Interface ICompanyNameProvider

#Region " Public Events "

    Event GetCompany(ByRef company As String)

#End Region ' Public Events

#Region " Public Methods "

    Function GetCurrentCompanyName() As String

#End Region ' Public Methods

End Interface
End Namespace
