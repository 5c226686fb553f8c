' Lets Sage-side validator groups report progress: SetProgress writes the text into the progress
' record's description, then raises OnProgressMessage so listeners see the same text.
Imports Prilelia.Sage200.Server.Types.Base
Imports Sage.ObjectStore
Imports Prilelia.Sage200.Server.Types
Namespace Prilelia.Sage200.Server.Validation
    Public MustInherit Class DTOValidatorGroup
        Inherits Prilelia.API.Common.Validation.DTOValidatorGroup

        Public Event OnProgressMessage(message As String)

        Protected Sub SetProgress(progressValue As String)
            ' CType fails with InvalidCastException if ProgressData.Data holds another type.
            CType(ProgressData.Data, PersistentSYSProgressData).Description = progressValue
            RaiseEvent OnProgressMessage(progressValue)
        End Sub
    End Class
End Namespace
