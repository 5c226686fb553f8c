' Project validation and integration exceptions, grouped under three ServiceException bases.
' InvalidProjectCodeValidationException derives from PostCodeValidatorException, so its status is
' stored under both "ExpRev" and "PostStatus". The detail validators keep the code under "ExpRev"
' and again under "GLCode". ProjectIntegrationDetailNotFound records the four lookup keys used for
' the missing detail.
Imports Prilelia.API.Framework.Exceptions

Namespace Exceptions
    Public Class ProjectCodeValidatorException
        Inherits ServiceException

        Public Sub New(ByVal message As String, ByVal status As String)
            MyBase.New(message)
            MyBase.Data.Add("PostStatus", status)
        End Sub
    End Class

    Public Class InvalidProjectCodeValidationException
        Inherits PostCodeValidatorException

        Public Sub New(ByVal message As String, ByVal status As String)
            MyBase.New(message, status)
            ' Different key from the "ExpRev" added by the base, so no duplicate-key exception.
            MyBase.Data.Add("PostStatus", status)
        End Sub
    End Class

    Public Class ProjectDetailsValidatorException
        Inherits ServiceException

        Public Sub New(ByVal message As String, ByVal code As String)
            MyBase.New(message)
            MyBase.Data.Add("ExpRev", code)
        End Sub
    End Class

    Public Class PRGLCodeInvalidValidationException
        Inherits ProjectDetailsValidatorException

        Public Sub New(ByVal message As String, ByVal glCode As String)
            MyBase.New(message, glCode)
            MyBase.Data.Add("GLCode", glCode)
        End Sub
    End Class

    Public Class IntegrationValidationException
        Inherits ProjectDetailsValidatorException

        Public Sub New(ByVal message As String, ByVal projectCode As String)
            MyBase.New(message, projectCode)
            ' The project code is stored under "GLCode", matching the key used by the sibling
            ' class.
            MyBase.Data.Add("GLCode", projectCode)
        End Sub
    End Class

    Public Class ProjectIntegrationException
        Inherits ServiceException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class ProjectIntegrationDetailNotFound
        Inherits ProjectIntegrationException

        Public Sub New(ByVal integrationCode As String, ByVal component As Integer, ByVal itemCode1 As String, ByVal itemCode2 As String)
            MyBase.New("Integration detail not found")
            MyBase.Data.Add("IntegrationCode", integrationCode)
            ' The component is stored as a boxed Integer, unlike the string entries around it.
            MyBase.Data.Add("Component", component)
            MyBase.Data.Add("ItemCode1", itemCode1)
            MyBase.Data.Add("ItemCode2", itemCode2)
        End Sub
    End Class

End Namespace
