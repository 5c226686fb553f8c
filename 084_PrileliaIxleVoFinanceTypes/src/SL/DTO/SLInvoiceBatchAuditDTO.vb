' Holds four strings for a batch, its number, status, type and a spare value, with no
' serialization attributes or behaviour.
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace SL.DTO
    Public Class SLInvoiceBatchAuditDTO

        Public Sub New()
        End Sub
        Public Property BatchNo As String

        Public Property BatchStatus As String

        Public Property BatchType As String

        Public Property Spare As String

    End Class

End Namespace
