' Splits a journal detail that carries short-code data into one detail per nominal code in that
' short code. Each code gets its percentage of the detail's transaction value, rounded to LocDp
' places, and any rounding drift is pushed back onto the codes one smallest unit at a time until
' the parts add up exactly. Each generated detail copies the parent's currency, VAT, analysis and
' rate fields and is run through NLJournalDetailValidatorGroup. The list is stored in
' ExpandedShortCodeItems only if every generated detail passes.
Imports Prilelia.API.Common
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.API.Framework


Namespace Validation.Detail
Public Class ApportionForShortCodes
	Inherits JournalDetailValidator
	''' <summary>
	''' Validator group that each expanded line is checked against; it must be set before a detail
	''' with short-code data is validated.
	''' </summary>
	Public Property NLJournalDetailValidatorGroup As Prilelia.API.Common.Validation.IDTOValidatorGroup

    Protected Overrides Function InternalValidate(nlJournalDetailDTO As NLJournalDetailDTO) As Boolean
        If nlJournalDetailDTO.ShortCodeData IsNot Nothing Then
            Dim expandedShortCodes As New List(Of NLJournalDetailDTO)
            Dim totalAppointed As Double = 0
            Dim detailAmount = nlJournalDetailDTO.TransactionValue.Value
            For Each nominalCode In nlJournalDetailDTO.ShortCodeData.NominalCodeList
                ' Example with LocDp 2: a 100.00 detail split 33.3333% three ways gives 33.33 for
                ' each code, totalling 99.99.
                nominalCode.AppointedValue = APIUtils.NewRound(nominalCode.Percentage / 100 * detailAmount, SageConfig.LocDp)
                totalAppointed += nominalCode.AppointedValue
            Next
            ' Loop to see if every shortcode amount is added up to the total amount of the detail. If not, adjust the shortcode amounts by 1 p at a time until the total is correct
            While APIUtils.NewRound(totalAppointed, SageConfig.LocDp) <> APIUtils.NewRound(detailAmount, SageConfig.LocDp)
                ' Each pass walks the codes in order, moving each one unit toward the detail
                ' amount and stopping as soon as the rounded totals match; in the example the
                ' first code becomes 33.34 and the loop ends. If the percentages do not add to
                ' 100, the whole gap is still spread across the codes this way.
                For Each nominalCode In nlJournalDetailDTO.ShortCodeData.NominalCodeList
                    Dim adjustment As Double = 1 / (10 ^ SageConfig.LocDp)
                    If totalAppointed > detailAmount Then
                        adjustment = -adjustment
                    End If
                    nominalCode.AppointedValue += adjustment
                    totalAppointed += adjustment
                    If APIUtils.NewRound(totalAppointed, SageConfig.LocDp) = APIUtils.NewRound(detailAmount, SageConfig.LocDp) Then
                        Exit For
                    End If
                Next
            End While
            Dim cnt As Integer = 0
            For Each nominalCode In nlJournalDetailDTO.ShortCodeData.NominalCodeList
                Dim expandedShortCode As New NLJournalDetailDTO With {
                    .NLJournalDTO = nlJournalDetailDTO.NLJournalDTO
                }
                expandedShortCode.Description = If(String.IsNullOrWhiteSpace(nlJournalDetailDTO.Description), nlJournalDetailDTO.ShortCodeData.Description, nlJournalDetailDTO.Description)
                expandedShortCode.NominalCode = nominalCode.NominalCode
                expandedShortCode.TransactionValue = APIUtils.NewRound(nominalCode.AppointedValue, SageConfig.LocDp)
                expandedShortCode.TransCurrencyCode = nlJournalDetailDTO.TransCurrencyCode
                expandedShortCode.RevalueStat = nlJournalDetailDTO.RevalueStat
                expandedShortCode.TransCurrencyType = nlJournalDetailDTO.TransCurrencyType
                expandedShortCode.VATCode = nlJournalDetailDTO.VATCode
                expandedShortCode.GoodsVATIndicator = nlJournalDetailDTO.GoodsVATIndicator
                expandedShortCode.AnalysisCodes.Code1 = nlJournalDetailDTO.AnalysisCodes.Code1
                expandedShortCode.AnalysisCodes.Code2 = nlJournalDetailDTO.AnalysisCodes.Code2
                expandedShortCode.AnalysisCodes.Code3 = nlJournalDetailDTO.AnalysisCodes.Code3
                expandedShortCode.TransBaseExcRate = nlJournalDetailDTO.TransBaseExcRate
                expandedShortCode.TransBaseFixRateInd = nlJournalDetailDTO.TransBaseFixRateInd
                expandedShortCode.SourceID = nlJournalDetailDTO.SourceID
                expandedShortCode.PostingCodeData = nominalCode.PostingCodeData
                ' Only the first expanded line carries the parent's extended long text, so the
                ' text is not repeated on every split line.
                If cnt = 0 Then
                    expandedShortCode.ExtendedLongText = nlJournalDetailDTO.ExtendedLongText
                End If
                If Not NLJournalDetailValidatorGroup.Validate(expandedShortCode) Then
                    Return False
                End If
                ' The base currency is blanked only after validation, so the validators still see
                ' the real currency code.
                If expandedShortCode.TransCurrencyCode = SageConfig.GetString("NLBASECURR") Then
                    expandedShortCode.TransCurrencyCode = String.Empty
                End If
                expandedShortCodes.Add(expandedShortCode)
                cnt += 1
            Next
            nlJournalDetailDTO.ExpandedShortCodeItems = expandedShortCodes
        End If
        Return True
    End Function
End Class
End Namespace
