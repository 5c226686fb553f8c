Imports Prilelia.DTO.Base

Namespace Validation
    Partial Public MustInherit Class SEDTOWarningValidatorBase(Of T As BusinessDTO)

        ''' <summary>
        ''' Raises the warning with its parameters given one by one, as AddMessage takes them.
        ''' </summary>
        Protected Overloads Function IgnoreWarning(ByVal objectToValidate As T, ByVal id As String, ByVal ParamArray erroneousValues As String()) As Boolean
            Return MyBase.IgnoreWarning(objectToValidate, id, erroneousValues, CType(Nothing, List(Of WarningOption)))
        End Function

    End Class
End Namespace
