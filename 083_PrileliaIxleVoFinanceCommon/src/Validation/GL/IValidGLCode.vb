Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Validation.GL
    ''' <summary>
    ''' Defines a way to validate a GL codes on TranATN
    ''' i.e., the main transaction rows (header and footer parts of the flow
    ''' in enterprise terms)GL codes. 
    ''' </summary>
    Public Interface IValidGLCode
        ''' <summary>
        ''' Options arrive per call rather than through properties, and the outcome comes back as a
        ''' ValidGLCodeResultDTO.
        ''' </summary>
        Function Validate(ByVal glCodeDTO As IGLCodeDetails, options As ValidGLCodeOptions) As ValidGLCodeResultDTO
        ReadOnly Property IsShortCode As Boolean
    End Interface
End Namespace
