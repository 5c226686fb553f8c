' Holds a customer, item and line with three analysis codes as plain strings; every property
' starts as an empty string rather than Nothing, and none is marked for serialization.
Imports Prilelia.DTO.Base

Namespace SL.DTO
  Public Class SLAnalDTO
        Public Sub New()
            Customer = String.Empty
            Item = String.Empty
            Line = String.Empty
            AnalysisCode1 = String.Empty
            AnalysisCode2 = String.Empty
            AnalysisCode3 = String.Empty

        End Sub

        Public Property Customer As String
        Public Property Item As String
        Public Property Line As String
        Public Property AnalysisCode1 As String
        Public Property AnalysisCode2 As String
        Public Property AnalysisCode3 As String


    End Class
End Namespace
