' Abstract base for PL invoice post-detail validators such as CheckTotalSign, fixing their
' BaseProperties to SourceID, Account and ItemNo.
Imports Prilelia.IxleVo.Finance.Types.PL

Namespace Validation.ItemPostDetails

    Public MustInherit Class PLInvoicePostDetailValidator
        Inherits Prilelia.IxleVo.Common.SEDTOValidator(Of Finance.Types.PL.PLInvoiceDTO)

        Protected Overrides ReadOnly Property BaseProperties As String()
            Get
                Return New String() {"SourceID", "Account", "ItemNo"}
            End Get
        End Property

    End Class
End Namespace
