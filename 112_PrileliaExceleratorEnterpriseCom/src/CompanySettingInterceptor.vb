' Before-advice that copies the current company name into the enterprise details provider ahead of
' any call to a method marked with the company-permission attribute; unmarked methods run
' unchanged.
Imports System.Reflection
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.Excelerator.Enterprise.Common.Core
Imports Spring.Aop
Imports Spring.Reflection.Dynamic

Public Class CompanySettingInterceptor
    Inherits SpringAttributeInterceptor
    Implements Spring.Aop.IMethodBeforeAdvice

    Public Property CompanyNameProvider As ICompanyNameProvider
    Public Property EnterpriseExceleratorDetailsProvider As IEnterpriseExceleratorDetailsProvider

    Protected Overrides ReadOnly Property Attribute As Type
        Get
            Return GetType(CompanyPermissionRequiredAttribute)
        End Get
    End Property

    Public Sub Before(ByVal method As MethodInfo, ByVal args() As Object, ByVal target As Object) Implements IMethodBeforeAdvice.Before

        ' check for our attribute..
        If CheckForAttribute(method) Then
            ' The name is fetched again on every marked call rather than kept here.
            EnterpriseExceleratorDetailsProvider.CurrentCompany = CompanyNameProvider.GetCurrentCompanyName()
        End If

    End Sub

End Class
