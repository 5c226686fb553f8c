' Applies the shared master property-length checks to posting-code records.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Common.Validation.Account

Namespace PostingCode
    Public Class PCDTOPropertyValidator
        Inherits MasterPropertyLengthValidator(Of PostingCodeDTO)
    End Class
End Namespace
