' Builds the group's validator list from a single settable member, STKeysValidator, so that one
' validator is the group's entire list.
Imports Prilelia.API.Common.Validation

Namespace Validation
    Public Class POReceiptBaseValidator
        Inherits DTOValidatorGroup

        Public Property STKeysValidator As IDTOValidator

        Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
            Get
                Return New List(Of IDTOValidator)(New IDTOValidator() {STKeysValidator})

            End Get
        End Property

    End Class
End Namespace
