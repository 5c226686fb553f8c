' Before-advice for methods marked with CompanyPermissionRequiredAttribute. It asks the shared
' base class whether the called method carries that attribute.
Imports Prilelia.Sage200.Types.Securable
Imports Prilelia.Sage200.Types.Interfaces
Imports Prilelia.DTO.Base.Exceptions
Imports Spring.Aop
Imports System.Reflection
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.Excelerator.Interfaces

Namespace Prilelia.Excelerator.Sage200.Standard.Core
Public Class CompanySettingInterceptor
    Inherits SpringAttributeInterceptor
    Implements Spring.Aop.IMethodBeforeAdvice
    Property CompanyNameProvider As ICompanyNameProvider

    Protected Overrides ReadOnly Property Attribute As System.Type
        Get
            Return GetType(CompanyPermissionRequiredAttribute)
        End Get
    End Property

    Public Sub Before(method As System.Reflection.MethodInfo, args() As Object, target As Object) Implements IMethodBeforeAdvice.Before
        ' Only the method's attributes are read here; the call goes on whatever the check returns,
        ' and args and target are not touched.
        CheckForAttribute(method)
    End Sub

End Class
End Namespace
