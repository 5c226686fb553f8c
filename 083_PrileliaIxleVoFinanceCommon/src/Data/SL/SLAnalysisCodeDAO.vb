' Specialises the general ledger analysis code access for the sales ledger by supplying its own
' kind code for each analysis code type. The two-argument Validate passes straight through to the
' base check.
Imports Prilelia.IxleVo.Finance.Types

Namespace Data.SL

    Public Class SLAnalysisCodeDAO
        Inherits GL.AnalysisCodeDAO
        Implements GL.ISLAnalysisCodeDAO


        Public Sub New()

        End Sub

        Protected Overrides Function CenaCodeKind(codeType As analysisCodeType) As String

            ' Each listed type has its own fixed kind code; any type not listed falls through to
            ' 016.
            Select Case codeType
                Case analysisCodeType.accountType : Return "011"
                Case analysisCodeType.userAnalysis1 : Return "012"
                Case analysisCodeType.userAnalysis2 : Return "013"
                Case analysisCodeType.userAnalysis3 : Return "014"
                Case analysisCodeType.userAnalysis4 : Return "015"
                Case Else
                    Return "016"
            End Select
        End Function


        Public Overridable Overloads Function Validate(ByVal codeType As analysisCodeType, ByVal analysisCode As String) As Boolean Implements GL.ISLAnalysisCodeDAO.Validate

            Return MyBase.Validate(codeType, analysisCode)

        End Function

        Public Overridable Overloads Function Validate(analysisCode As String) As Boolean Implements GL.ISLAnalysisCodeDAO.Validate

            Return False

        End Function
    End Class
End Namespace
