Namespace Data.PL
    ''' <summary>
    ''' Data Access Object for the Analysis Codes of the PL module
    ''' </summary>
    ''' <remarks>Depending on the configuration, the analysis code for Supplier Analysis can be either Department or custom source</remarks>
    Public Class PLAnalysisCodeDAO
        Inherits Finance.Common.Data.GL.AnalysisCodeDAO
        Implements Common.Data.GL.IPLAnalysisCodeDAO

#Region " Variables and Constructors "

        ''' <summary>
        ''' Determines if the Department must be used for the analysis codes or the custom source
        ''' </summary>       
        ''' <remarks></remarks>
        Private _useDeptForAnalysis As Boolean


#End Region

#Region " Properties "
        ''' <summary>
        ''' Wrapper for the _useDeptForAnalysis variable 
        ''' </summary>
        ''' <remarks></remarks>
        Public Property UseDeptForAnalysis() As Boolean Implements Common.Data.GL.IPLAnalysisCodeDAO.UseDeptForAnalysis
            Get
                Return _useDeptForAnalysis
            End Get
            Set(ByVal Value As Boolean)
                ' CenaCodeKind reads this flag on every call, so a change takes effect on the next
                ' lookup.
                _useDeptForAnalysis = Value
            End Set
        End Property
#End Region

#Region " Methods "
        ''' <summary>
        ''' Returns the Cena code of the analysis code
        ''' </summary>
        ''' <param name="codeType">different values for each different of analysis code</param>
        ''' <returns>The Cena code of the analysis code</returns>
        ''' <remarks>Returns the corresponding code depending on the config "Use Dept as Analysis 1-4" of SupplierAddress 
        ''' </remarks>
        Protected Overrides Function CenaCodeKind(codeType As Types.analysisCodeType) As String
            ' With UseDeptForAnalysis set, analysis codes 1 to 3 all map to "009" and share one
            ' list of codes. Otherwise each of them has its own code. Codes 4 and 5 ignore the
            ' setting.
            Select Case codeType
                Case Types.analysisCodeType.analysisCode1
                    If (_useDeptForAnalysis) Then
                        Return "009"
                    Else
                        Return "052"
                    End If
                Case Types.analysisCodeType.analysisCode2
                    If (_useDeptForAnalysis) Then
                        Return "009"
                    Else
                        Return "053"
                    End If
                Case Types.analysisCodeType.analysisCode3
                    If (_useDeptForAnalysis) Then
                        Return "009"
                    Else
                        Return "054"
                    End If
                Case Types.analysisCodeType.analysisCode4
                    Return "055"
                Case Types.analysisCodeType.analysisCode5
                    Return "056"
                Case Else
                    ' Any type beyond analysisCode5 falls through to this code.
                    Return "057"

            End Select
        End Function

        ''' <summary>
        ''' Validates that the analysis code exists
        ''' </summary>
        ''' <param name="codeType">the type of analysis code to validate against</param>
        ''' <param name="analysisCode">the analysisCode to validate</param>
        ''' <returns>True if it's valid, false if it doesn't exist</returns>
        ''' <remarks></remarks>
        Public Overrides Function Validate(codeType As Types.analysisCodeType, analysisCode As String) As Boolean Implements Common.Data.GL.IPLAnalysisCodeDAO.Validate
            ' Adds nothing to the base check. The override exists so the base validation is
            ' exposed through IPLAnalysisCodeDAO.Validate.
            Return MyBase.Validate(codeType, analysisCode)
        End Function


#End Region

    End Class

End Namespace
