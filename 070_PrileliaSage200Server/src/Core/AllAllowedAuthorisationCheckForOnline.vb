' Grants every request: IsAllowed returns True for any type name, and Reset has no state to clear.
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Server.Types.Interfaces

Namespace Prilelia.Sage200.Server.Core

    Public Class AllAllowedAuthorisationCheckForOnline
        Implements IAuthorisationCheck
        Public Sub Reset() Implements IAuthorisationCheck.Reset
        End Sub

        Public Function IsAllowed(typeName As String) As Boolean Implements IAuthorisationCheck.IsAllowed
            Return True
        End Function
    End Class
End Namespace
