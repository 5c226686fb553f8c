' Groups the validators used when a supplier master record is downloaded; the only member is the
' injected NotesMergeValidator, returned in a new one-item list on each read.
Imports Prilelia.API.Common.Validation
Imports System.ServiceModel

Public Class SupplierMasterDownloadGroup
    Inherits DTOValidatorGroup

    Public Property NotesMergeValidator() As IDTOValidator

    Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
        Get
            Return New List(Of IDTOValidator) From {NotesMergeValidator}
        End Get
    End Property

End Class
