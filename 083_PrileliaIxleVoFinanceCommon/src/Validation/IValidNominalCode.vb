Namespace Validation
    Public Interface IValidNominalCode
        ''' <summary>
        ''' Questions the use of the validate method below. this is thus
        ''' a definitive answer
        ''' </summary>
        Property ProjectAllowDirect() As ValidNominalCode.ProjectAllowDirectEnum

        'Sets the short code validation on or off. Set before running Validate()
        Property AllowShortCodes() As Boolean
        Property IsShortCode() As Boolean
        Property AllowSuspended() As Boolean
        ReadOnly Property PostingCodeData As Finance.Types.GL.PostingCodeDTO
        ReadOnly Property ShortCodeData As Finance.Types.GL.NLShortCodeDTO
        Property NominalCodeDAO As Data.GL.INominalCodeDAO
        Property AccountCodeDAO As Data.GL.IAccountCodeDAO
        Property CostCentreDAO As Data.GL.ICostCentreDAO
        Property NLShortCodeDAO As Data.GL.INLShortCodeDAO
        Property CodeStructureProvider As CodeStructureProvider

        ''' <summary>
        ''' Validate returns nothing, so its outcome must come from this object's state or an
        ''' exception.
        ''' </summary>
        Sub Validate(ByVal code As String)

        ''' <summary>
        ''' This overload takes shortCodesOK per call, alongside the AllowShortCodes property.
        ''' </summary>
        Sub Validate(ByVal code As String, ByVal shortCodesOK As Boolean)

    End Interface
End Namespace
