Imports Prilelia.API.Types.Interfaces

''' <summary>
''' The company a module works on: the one entered on the sheet (GetCompany, answered by the
''' module), otherwise the company of the connection the API opened.
''' </summary>
Public Class CompanyNameProvider
    Implements Prilelia.Excelerator.Interfaces.ICompanyNameProvider

    Public Event GetCompany(ByRef company As String) Implements Prilelia.Excelerator.Interfaces.ICompanyNameProvider.GetCompany

    Public Property CurrentCompanyNameProvider As ICurrentCompanyNameProvider

    Public Function GetCurrentCompanyName() As String Implements Prilelia.Excelerator.Interfaces.ICompanyNameProvider.GetCurrentCompanyName
        Dim company As String = ""
        RaiseEvent GetCompany(company)
        If String.IsNullOrWhiteSpace(company) AndAlso CurrentCompanyNameProvider IsNot Nothing Then
            company = CurrentCompanyNameProvider.GetCurrentCompanyName()
        End If
        Return company
    End Function
End Class
