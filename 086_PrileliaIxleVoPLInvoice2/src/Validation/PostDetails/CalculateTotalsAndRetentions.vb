' Totals are recalculated first. For goods-with-retention invoices, each goods line yields one
' deduction line per retention type on its code. Lines with the same code and type are merged and
' appended to the invoice, and their local values are summed into the calculated retention amount.
' Totals are then recalculated again so the new negative lines count. The ceraCode field is shared
' state, overwritten by every code lookup.
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Types.CS
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data.CE
Imports Prilelia.IxleVo.Finance.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.PostDetails
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransactionItem
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.API.Types.Utils
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.PL
Imports Prilelia.IxleVo.PLInvoice2.Data.CE
Imports Prilelia.API.Framework

Namespace Validation.PostDetails
	''' <summary>
	''' Adds retention deduction lines to goods-with-retention invoices, only when both the DA0370
	''' project switch and the CODPLRET policy are on.
	''' </summary>
	Public Class CalculateTotalsAndRetentions
		Inherits CalculateTotalsValidator

		Public Property CERaCodeDAO As ICERaCodeDAO
		Public Property CEratypeDAO As ICEratypeDAO

		Protected ceraCode As CeracodeDTO

		Protected Overrides Function ValidateGroup(ByVal contextParams As System.Collections.IDictionary, ByVal errors As Spring.Validation.IValidationErrors, ByVal validationContext As Object) As Boolean
			Dim finTransItem As FinancialTransItemDTO = validationContext

			If ProjectConfig.DA0370 AndAlso CType(SageConfig, IPolicy).GetBool("CODPLRET", False) Then
				CalculateTotals(finTransItem)
				If finTransItem.VATMethod = FinancialTransVATMethodEnum.GoodsRet Then
					AddRetentionLines(finTransItem)
				End If
				' This second pass includes the appended retention lines; the method returns True
				' either way, so it never fails validation.
				CalculateTotals(finTransItem)
			End If

			Return True
		End Function

		Protected Sub AddRetentionLines(ByVal plInvoice As PLInvoiceDTO)
			Dim retLines As New List(Of PLInvoiceDetailDTO)

			Dim plDet As PLInvoiceDetailDTO
			For Each plDet In plInvoice.DetailList
				' Only goods lines ("G") produce retentions; the lines created here are marked
				' "R".
				If plDet.GoodsVATIndicator = "G" Then
					retLines.AddRange(CalculateAndAddRetentionLine(plDet))
				End If
			Next

			Dim retLinesMatched As New List(Of PLInvoiceDetailDTO)
			Dim retLine As PLInvoiceDetailDTO
			' Merging example: goods lines of 100 and 50 under the same code and type at 5% give
			' -5 and -2.5, which become one line of -7.5.
			For Each retLine In retLines
				Dim matched As Boolean = False
				Dim retLineMatched As PLInvoiceDetailDTO
				For Each retLineMatched In retLinesMatched
					If retLineMatched.RetentionCode = retLine.RetentionCode AndAlso retLineMatched.RetentionType = retLine.RetentionType Then
						retLineMatched.LocalValue = APIUtils.NewRound(retLineMatched.LocalValue + retLine.LocalValue, SageConfig.LocDp)
						' Merged currency values round to the account currency's decimal places,
						' while local values round to LocDp.
						retLineMatched.CurrencyValue = APIUtils.NewRound(retLineMatched.CurrencyValue + retLine.CurrencyValue, plInvoice.AccountBaseCurrConv.DecimalPlaces)
						matched = True
						Exit For
					End If
				Next
				If Not matched Then
					retLinesMatched.Add(retLine)
				End If
			Next

			For Each retLine In retLinesMatched
				plInvoice.DetailList.Add(retLine)
			Next

			' The sum is of negative local values, so the calculated retention amount is zero or
			' negative, e.g. -7.5.
			plInvoice.RetentionAmountCalculated = 0
			For Each retLine In retLinesMatched
				plInvoice.RetentionAmountCalculated += retLine.LocalValue
			Next

		End Sub

		Protected Function CalculateAndAddRetentionLine(ByVal plDet As PLInvoiceDetailDTO) As List(Of PLInvoiceDetailDTO)
			Dim retLines As New List(Of PLInvoiceDetailDTO)

			Dim retCode As String
			' An invoice-level default retention code overrides the code on each detail line.
			If String.IsNullOrWhiteSpace(plDet.PLInvoiceDTO.DefaultRetentionCode) Then
				retCode = plDet.RetentionCode
			Else
				retCode = plDet.PLInvoiceDTO.DefaultRetentionCode
			End If
			Me.ceraCode = Me.CERaCodeDAO.GetData(retCode)
			' If no retention code record is found, that goods line adds no retention lines.
			If Me.ceraCode IsNot Nothing Then
				' there could be up to 5 different retentions with separate GL codes - set each
				With Me.ceraCode
					' Each of the five type slots with a non-blank type adds one line, using that
					' slot's percentage.
					If Not String.IsNullOrWhiteSpace(.RetentionType1) Then retLines.Add(CreateRetentionDetail(plDet, .RetentionType1, retCode, .Percentage1))
					If Not String.IsNullOrWhiteSpace(Me.ceraCode.RetentionType2) Then retLines.Add(CreateRetentionDetail(plDet, .RetentionType2, retCode, .Percentage2))
					If Not String.IsNullOrWhiteSpace(Me.ceraCode.RetentionType3) Then retLines.Add(CreateRetentionDetail(plDet, .RetentionType3, retCode, .Percentage3))
					If Not String.IsNullOrWhiteSpace(Me.ceraCode.RetentionType4) Then retLines.Add(CreateRetentionDetail(plDet, .RetentionType4, retCode, .Percentage4))
					If Not String.IsNullOrWhiteSpace(Me.ceraCode.RetentionType5) Then retLines.Add(CreateRetentionDetail(plDet, .RetentionType5, retCode, .Percentage5))
				End With
			End If

			Return retLines

		End Function

		Private Function CreateRetentionDetail(ByVal plDetail As PLInvoiceDetailDTO,
																					 ByVal retentionType As String,
																					 ByVal retentionCode As String,
																					 ByVal percentage As Decimal) As PLInvoiceDetailDTO
			Dim retLine As New PLInvoiceDetailDTO
			' The type is trimmed for the lookup, but the untrimmed value is stored on the line
			' and used when merging.
			Dim ceratype = Me.CEratypeDAO.GetData(retentionType.TrimEnd())
			If ceratype IsNot Nothing Then
				' we now have retention GL code - set up rest of detail record.
				retLine.PLInvoiceDTO = plDetail.PLInvoiceDTO
				retLine.GoodsVATIndicator = "R"
				retLine.NominalCode = ceratype.GLCode
				' Example: a local value of 200 at 2.5% gives -(200 × 2.5 / 100) = -5, rounded to
				' LocDp.
				retLine.LocalValue = -NewRound((plDetail.LocalValue * Convert.ToDouble(percentage)) / 100, SageConfig.LocDp)
				retLine.CurrencyValue = -NewRound((plDetail.CurrencyValue * Convert.ToDouble(percentage)) / 100, SageConfig.LocDp)
				retLine.RetentionType = retentionType
				retLine.RetentionCode = retentionCode
			End If
			Return retLine
		End Function

	End Class
End Namespace
