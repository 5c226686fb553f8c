' Declares a list type that holds DTO validator groups.
Imports Prilelia.API.Common.Validation

Namespace Validation
    Public Class DTOValidatorGroupList
        Inherits List(Of DTOValidatorGroup)
    End Class
End Namespace
