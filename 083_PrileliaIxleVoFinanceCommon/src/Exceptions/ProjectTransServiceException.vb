' Project transaction validation exceptions that record a value under "ProjectCode".
' ExpRevTypeInvalidValidationException reuses that key for the project type.
' ExpRevCodeInvalidValidationException also adds it under "Code".
Imports Prilelia.API.Framework.Exceptions

Namespace Exceptions
    Public Class ProjectTransValidatorException
        Inherits ServiceException

        Public Sub New(ByVal message As String, ByVal code As String)
            MyBase.New(message)
            MyBase.Data.Add("ProjectCode", code)
        End Sub
    End Class

    Public Class ExpRevTypeInvalidValidationException
        Inherits ProjectTransValidatorException

        Public Sub New(ByVal message As String, ByVal projectType As String)
            MyBase.New(message, projectType)
            ' The indexer overwrites the base entry; Add would throw on the duplicate key.
            MyBase.Data("ProjectCode") = projectType
        End Sub
    End Class

    Public Class ExpRevCodeInvalidValidationException
        Inherits ProjectTransValidatorException

        Public Sub New(ByVal message As String, ByVal projectCode As String)
            MyBase.New(message, projectCode)
            MyBase.Data.Add("Code", projectCode)
        End Sub
    End Class

End Namespace
