Imports Spring.Validation

Namespace Validation.GL
    Public Enum ProjectAllowDirectEnum
        ViaProjectOnly
        NotViaProject
        None
        Direct = ViaProjectOnly
    End Enum

    ''' <summary>
    ''' Use GetXXX(),SetXXX() to set for each data member, call Validate() 
    ''' to test for the configuration given and sets a validation message
    ''' </summary>
    Public Interface IGLCodeValidator
        Inherits IValidator
        ''' <summary>
        ''' Spring.NET's IValidator supplies validation; the settable properties configure it, and
        ''' read-only IsShortCode is an output.
        ''' </summary>
        Property ProjectAllowDirect() As ProjectAllowDirectEnum
        Property AllowShortCodes() As Boolean

        ReadOnly Property IsShortCode() As Boolean
        Property AllowSuspended() As Boolean
        Property AllowGeneratedCodes() As Boolean

    End Interface
End Namespace
