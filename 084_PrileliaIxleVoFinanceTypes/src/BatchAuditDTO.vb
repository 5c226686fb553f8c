''' <summary>
''' Plain holder for four strings, BatchNo, Batchstat, Batchtype and Spare, with no logic.
''' </summary>
Public Class BatchAuditDTO

#Region "Constructors"

    Public Sub New()
    End Sub

#End Region

#Region "Properties"

    Public Property BatchNo As String
    Public Property Batchstat As String
    Public Property Batchtype As String
    Public Property Spare As String

#End Region

End Class
