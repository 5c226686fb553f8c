' Holds a batch number, status and type as three unattributed auto-properties.
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes

Namespace CB.DTO
    Public Class CBBatchAudDTO
        Public Property BatchNo As String
        Public Property Status As String
        Public Property [Type] As String
    End Class
End Namespace
