Imports Prilelia.API.Common
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Validation.Detail
Public Class SetLineDescription
	Inherits JournalDetailValidator

	Protected Overrides Function InternalValidate(nljournalDetail As NLJournalDetailDTO) As Boolean
		'Default the detail Description from the Header Description
		'If blank the detail Description will default to the Posting Transaction Code's Description
		With nljournalDetail
			' The header item description takes priority over the posting code's description. A
			' non-blank line description is never replaced.
			If String.IsNullOrWhiteSpace(.Description) AndAlso Not String.IsNullOrWhiteSpace(.NLJournalDTO.Description) Then
				.Description = .NLJournalDTO.Description
			ElseIf String.IsNullOrWhiteSpace(.Description) AndAlso .PostingCodeData IsNot Nothing Then
				' Left keeps at most 20 characters and returns shorter strings whole.
				.Description = Left(.PostingCodeData.Description, 20)
			End If
		End With
		Return True
	End Function
End Class
End Namespace
