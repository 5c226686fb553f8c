' Validates or defaults a journal detail's two fixed-rate flags, transaction-to-base and
' base-to-reporting, as Y or N, then combines them into the detail's FixRateInd. Defaults come
' from the NLFIXIND system option. A supplied flag other than Y or N, in either case, fails with a
' message.
Imports Prilelia.API.Common
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Common.Types.Interfaces

Namespace Validation.Detail
Public Class SetFixedRateIndicators
	Inherits JournalDetailValidator

	Protected Overrides Function InternalValidate(nlJournalDetailDTO As NLJournalDetailDTO) As Boolean
		Dim fixRateInd As New FixRateIndicator()
        Dim fixRateIndSystemOption As New FixRateIndicator()
        With nlJournalDetailDTO
			' Blank flags below are defaulted from this indicator's TransBaseFixRateInd and
			' BaseReptFixRateInd, which are read after the NLFIXIND option is loaded into it.
			fixRateInd.FixRateInd = SageConfig.GetString("NLFIXIND")
			If Not String.IsNullOrWhiteSpace(.TransBaseFixRateInd) Then
				If .TransBaseFixRateInd.ToUpper() <> "Y" And .TransBaseFixRateInd.ToUpper() <> "N" Then
					AddMessage("TransBaseFixRateIndInvalid")
					Return False
				End If
			Else
				.TransBaseFixRateInd = IIf(fixRateInd.TransBaseFixRateInd, "Y", "N")
			End If
			If Not String.IsNullOrWhiteSpace(.BaseReptFixRateInd) Then
				If .BaseReptFixRateInd.ToUpper() <> "Y" And .BaseReptFixRateInd.ToUpper() <> "N" Then
					AddMessage("BaseRepFixRateIndInvalid")
					Return False
				End If
			Else
				.BaseReptFixRateInd = IIf(fixRateInd.BaseReptFixRateInd, "Y", "N")
            End If

            'Update NLJournalDetail with value from CE system option
            fixRateIndSystemOption.BaseReptFixRateInd = CType(IIf(.BaseReptFixRateInd.ToUpper() = "Y", True, False), Boolean)
            fixRateIndSystemOption.TransBaseFixRateInd = CType(IIf(.TransBaseFixRateInd.ToUpper() = "Y", True, False), Boolean)
            .FixRateInd = fixRateIndSystemOption.FixRateInd
        End With
        Return True
	End Function
End Class
End Namespace
