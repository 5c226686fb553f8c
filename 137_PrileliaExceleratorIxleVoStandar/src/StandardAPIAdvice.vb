Imports Spring.Aop

''' <summary>
''' This class offers before advice for all APIs.
''' </summary>
Public Class StandardAPIAdvice
    Inherits StandardAuthenticationBase
    Implements IMethodBeforeAdvice

    ''' <summary>
    ''' Runs before every advised API call, and applies the selected connection before the
    ''' licence check.
    ''' </summary>
    Public Sub Before(ByVal method As Reflection.MethodInfo, ByVal args() As Object, ByVal target As Object) Implements IMethodBeforeAdvice.Before

        'Open the connection. Not strictly necessary, but useful to ensure
        'an open connection is ready for use.
        OpenConnection()

        ' Checked only on the first call per advice instance.
        CheckLicence(target)

    End Sub


End Class
