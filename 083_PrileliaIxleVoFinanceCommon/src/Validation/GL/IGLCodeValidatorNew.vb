' Carries the same five properties as IGLCodeValidator but does not inherit Spring's IValidator.
Namespace Validation.GL
    Public Interface IGLCodeValidatorNew

        ''' <summary>
        ''' Direct is defined equal to ViaProjectOnly, both 0, so reading this property back cannot
        ''' tell the two apart.
        ''' </summary>
        Property ProjectAllowDirect() As ProjectAllowDirectEnum
        Property AllowShortCodes() As Boolean
        ReadOnly Property IsShortCode() As Boolean
        Property AllowSuspended() As Boolean
        Property AllowGeneratedCodes() As Boolean

    End Interface
End Namespace
