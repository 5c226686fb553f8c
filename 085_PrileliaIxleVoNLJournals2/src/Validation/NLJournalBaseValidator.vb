Imports Prilelia.API.Common.Validation

Namespace Validation
    ''' <summary>
    ''' Supplies DTOValidatorGroup with its validator list by overriding Validators.
    ''' </summary>
    Public Class NLJournalBaseValidator
        Inherits DTOValidatorGroup

        ''' <summary>
        ''' Validators reads this on every access, so setting it again affects later reads.
        ''' </summary>
        Public Property STKeysValidator As IDTOValidator

        ''' <summary>
        ''' Each read builds a new one-element list, so changing a returned list does not change the
        ''' group.
        ''' </summary>
        Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
            Get
                ' STKeysValidator is the only validator this group runs.
                Return New IDTOValidator() {STKeysValidator}.ToList()
            End Get
        End Property
    End Class
End Namespace
