' Checks a journal detail's VAT code against VATCodeDAO and fails with a message when the code is
' not found. When the line has both a net and a gross value, it derives the net transaction value
' from the gross using the code's percentage. A blank VAT code skips all of this and passes.
Imports Prilelia.API.Common
Imports Prilelia.IxleVo.Finance.Common.Data.CE
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.API.Framework

Namespace Validation.Detail
Public Class NLVatCodeValidator
	Inherits JournalDetailValidator


	Public Property VATCodeDAO As IVATCodeDAO

    Protected Overrides Function InternalValidate(nlJournalDetailDTO As NLJournalDetailDTO) As Boolean
        If Not String.IsNullOrWhiteSpace(nlJournalDetailDTO.VATCode) Then

            Dim vatCodeData = VATCodeDAO.GetData(nlJournalDetailDTO.VATCode)
            If vatCodeData Is Nothing Then
                AddMessage("InvalidVatCodeEntered", nlJournalDetailDTO.VATCode)
                Return False
            End If

            With nlJournalDetailDTO
                If .TransactionValue <> 0 And .GrossValue <> 0 Then
                    ' Example: a gross of 120.00 at 20% gives a diff of 120 and a net of 100.00.
                    Dim diff = 100 + vatCodeData.Percentage
                    .TransactionValue = APIUtils.NewRound((.GrossValue * 100) / diff, SageConfig.LocDp)
                ElseIf .TransactionValue <> 0 Then
                End If

            End With

        End If

        Return True
    End Function
End Class
End Namespace
