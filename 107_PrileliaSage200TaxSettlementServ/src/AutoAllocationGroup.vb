' Wraps AutoAllocation as a validator group with that single member, so it runs through the
' S200DTOValidatorGroup base on its own.
Imports Prilelia.API.Common.Validation
Imports Prilelia.API.Types
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Server.Validation.Results

Public Class AutoAllocationGroup
    Inherits S200DTOValidatorGroup

    Private ReadOnly AutoAllocation As IDTOValidator

    Public Sub New(autoAllocation As AutoAllocation)
        ' A missing validator fails at construction, not later when the group runs.
        Ensure.IsNotNull(NameOf(autoAllocation), autoAllocation)
        Me.AutoAllocation = autoAllocation
    End Sub

    Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
        Get
            Return New List(Of IDTOValidator) From {
                Me.AutoAllocation
            }
        End Get
    End Property

End Class
