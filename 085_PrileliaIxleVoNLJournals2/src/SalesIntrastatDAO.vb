' Turns rows from nominal journal queries into DTOs. NLJournalsPostedListRowMapper builds the
' summary list of posted journals, and NLJournalsPostedDownloadRowMapper builds one posted
' transaction per row. NLJournalResultSetExtractor builds a single unposted journal whose detail
' lines sit in ten numbered column groups on each row. Every mapper casts the reader to
' NullMappingDataReader, so callers must supply that reader type. The extractor's FixRateIndicator
' is used as a converter that splits each line's fixed-rate code into two Y/N flags.
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Spring.Data.Generic
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.Financial

Public Class NLJournalGetDataQueryBuilder
	Inherits SageQueryBuilder

	Public Function BuildGetQuery() As String
		' Returns an empty query string.
		Return String.Empty
	End Function

End Class

Friend Class NLJournalsPostedListRowMapper
	Implements IRowMapper(Of NLJournalsPostedDownloadDTO)

	Public Overridable Function MapRow(ByVal reader As IDataReader, ByVal rowNum As Integer) As NLJournalsPostedDownloadDTO Implements IRowMapper(Of NLJournalsPostedDownloadDTO).MapRow
		Dim postedDTO As New NLJournalsPostedDownloadDTO
		' DirectCast throws if the reader is not a NullMappingDataReader.
		Dim dataReader As NullMappingDataReader = DirectCast(reader, NullMappingDataReader)
		postedDTO.Reference = dataReader.GetString("journal_number")
		postedDTO.Description = dataReader.GetString("journal_desc")
		postedDTO.TransPeriod = dataReader.GetString("trans_period")
		postedDTO.NLYear = dataReader.GetString("nlyear")
		postedDTO.TransactionGroup = dataReader.GetString("transaction_group")
		Return postedDTO
	End Function

End Class

Friend Class NLJournalResultSetExtractor
	Implements IResultSetExtractor(Of NLJournalDTO)

	Public Property ProjectConfig As IProjectConfiguration
	Public Property SageConfig As ISageConfiguration
	Public Property FixRateIndicator As IFixRateIndicator

	Public Function ExtractData(ByVal reader As IDataReader) As NLJournalDTO Implements IResultSetExtractor(Of NLJournalDTO).ExtractData
		' The header fields are read from the first row only; later rows contribute only detail
		' lines.
		Dim isFirstRow As Boolean = True
		' With no rows the loop never runs and Nothing is returned.
		Dim nlJournalDTO As NLJournalDTO = Nothing
		While reader.Read()
			If isFirstRow Then
				nlJournalDTO = BuildNlJournalDTO(reader)
			End If
			isFirstRow = False
			' Each row holds up to ten line slots in columns suffixed 01 to 10. Every slot is
			' visited, and empty ones are skipped inside BuildNlJournalDetailDTO.
			For index As Integer = 1 To 10
				BuildNlJournalDetailDTO(nlJournalDTO, reader, index)
			Next
		End While
		Return nlJournalDTO
	End Function

	Protected Overridable Function BuildNlJournalDTO(ByVal reader As IDataReader) As NLJournalDTO
		Dim nlJournalDTO As New NLJournalDTO
		Dim dataReader As NullMappingDataReader = DirectCast(reader, NullMappingDataReader)
		With nlJournalDTO
			.ActionIndicator = dataReader.GetString("action_indicator")
			.AnalysisCodes.Code1 = dataReader.GetString("analysis1")
			.AnalysisCodes.Code2 = dataReader.GetString("analysis2")
			.AnalysisCodes.Code3 = dataReader.GetString("analysis3")
			' Dated is read from the transdate column and EffectiveDate from the dated column.
			.Dated = dataReader.GetNullableOfDate("transdate")
			.EffectiveDate = dataReader.GetNullableOfDate("dated")
			.ExpiryDate = dataReader.GetNullableOfDate("expiry_date")
			.GroupIndicator = dataReader.GetString("group_journal")
			.HoldIndicator = dataReader.GetString("hold_indicator")
			.ItemNo = dataReader.GetString("journal_no")
			Dim journalType As Integer = dataReader.GetInteger("journal_type")
			' The numeric type is zero-padded to two digits, so 3 becomes "03"; zero or a negative
			' value gives an empty type.
			If journalType > 0 Then
				.JournalType = Format(journalType, "00")
			Else
				.JournalType = String.Empty
			End If
			.Description = dataReader.GetString("narrative")
			.TransPeriod = dataReader.GetString("period_indicator")
			.YearIndicator = dataReader.GetString("nlyear")
			.Source1 = dataReader.GetString("source1")
			.Source2 = dataReader.GetString("source2")
		End With
		Return nlJournalDTO
	End Function

	Protected Overridable Function BuildNlJournalDetailDTO(ByVal financialTransItem As IFinancialTransItem, ByVal reader As IDataReader, ByVal index As Integer) As NLJournalDetailDTO
		Dim dataReader As NullMappingDataReader = DirectCast(reader, NullMappingDataReader)
		' Index 7 gives suffix "07", so the slot's columns are read as nominal_codes07,
		' exchange_rate07 and so on.
		Dim suffix As String = Format(index, "00")
		Dim nominalCode As String = dataReader.GetString("nominal_codes" & suffix)
		' A blank nominal code marks an unused slot, so no detail is created for it.
		If String.IsNullOrWhiteSpace(nominalCode) Then
			Return Nothing
		End If

		' The detail is created through the parent's CreateDetail; the cast fails if that returns
		' another detail type.
		Dim detailDTO As NLJournalDetailDTO = DirectCast(financialTransItem.CreateDetail(), NLJournalDetailDTO)
		Dim useReportingRates As Boolean
		With detailDTO
			.NominalCode = nominalCode
			.TransBaseExcRate = dataReader.GetDouble("exchange_rate" & suffix)
			.FixRateInd = dataReader.GetString("fix_rate_ind" & suffix)
			.TransactionValue = dataReader.GetDouble("trans_amount" & suffix)
			.LocalValue = dataReader.GetDouble("line_amounts" & suffix)
			' CurrencyValue is always set equal to LocalValue.
			.CurrencyValue = .LocalValue
			.TransCurrencyCode = dataReader.GetString("curr_code" & suffix)
			.Description = dataReader.GetString("line_narrative" & suffix)
			.TransBaseOperator = dataReader.GetString("multidiv" & suffix)
			.ReportingValue = dataReader.GetDouble("report_amount" & suffix)
			.ReportingCurrencyCode = dataReader.GetString("rept_curr_cd" & suffix)
			.TransCurrencyType = dataReader.GetString("curr_type" & suffix)
			.RevalueStat = dataReader.GetString("revalue_status" & suffix)
			.VATCode = dataReader.GetString("line_vatcodes" & suffix)
			' The shared FixRateIndicator is overwritten for every line. For example, code "T"
			' yields TransBaseFixRateInd "Y" and BaseReptFixRateInd "N".
			Me.FixRateIndicator.FixRateInd = .FixRateInd
			.TransBaseFixRateInd = CStr(IIf(Me.FixRateIndicator.TransBaseFixRateInd, "Y", "N"))
			.BaseReptFixRateInd = CStr(IIf(Me.FixRateIndicator.BaseReptFixRateInd, "Y", "N"))
			.TransBaseFreqInd = dataReader.GetString("curr_freq" & suffix)
			' Project and expense/revenue codes are read only when the PR_INSTAL setting is on.
			If SageConfig.GetBool("PR_INSTAL") Then
				.ProjectCode = dataReader.GetString("jobcode" & suffix)
				.ExpRevCode = dataReader.GetString("expcode" & suffix)
			End If
			useReportingRates = False
			' Separate reporting rates are used only when DA0659 is enabled and this slot's
			' rep_rate1 column is not null.
			If ProjectConfig.DA0659 AndAlso Not dataReader.IsDBNull(dataReader.GetOrdinal("rep_rate1" & suffix)) Then
				useReportingRates = True
			End If
			If useReportingRates Then
				' In this branch the transaction-to-base rate and operator come from the txn_
				' columns, replacing the values read from exchange_rate and multidiv above.
				.BaseRepExcRate = dataReader.GetDouble("rep_rate1" & suffix)
				.TransBaseExcRate = dataReader.GetDouble("txn_rate1" & suffix)
				.BaseRepOperator = dataReader.GetString("rep_op1" & suffix)
				.TransBaseOperator = dataReader.GetString("txn_op1" & suffix)
			Else
				' These reads repeat the ones above, so without reporting rates the legacy
				' exchange_rate and multidiv columns decide the rate.
				.TransBaseExcRate = dataReader.GetDouble("exchange_rate" & suffix)
				.TransBaseOperator = dataReader.GetString("multidiv" & suffix)
			End If
			' The goods/VAT indicator is read only when NLVATLINES is set; a missing setting
			' counts as off.
			If SageConfig.GetBool("NLVATLINES", False) Then
				.GoodsVATIndicator = dataReader.GetString("gorv" & suffix)
			End If
		End With
		SetCreditAndDebit(detailDTO)
		Return detailDTO
	End Function

	Private Sub SetCreditAndDebit(ByVal nlJrnDetDTO As NLJournalDetailDTO)
		With nlJrnDetDTO
			' The signed amount is split into two non-negative sides: -125.50 gives Credit 125.50
			' and Debit 0, while 40 gives Debit 40. A null value fails the comparison and ends
			' with both sides 0.
			If .TransactionValue >= 0 Then
				.DebitValue = .TransactionValue
				.CreditValue = 0
			Else
				.CreditValue = -.TransactionValue.GetValueOrDefault(0)
				.DebitValue = 0
			End If
		End With
	End Sub

End Class

Friend Class NLJournalsPostedDownloadRowMapper
	Implements IRowMapper(Of NLtranDTO)

	Public Property ProjectConfig As IProjectConfiguration

	''' <summary>
	''' Builds one posted NL transaction per row.
	''' </summary>
	Public Overridable Function MapRow(ByVal reader As IDataReader, ByVal rowNum As Integer) As NLtranDTO Implements IRowMapper(Of NLtranDTO).MapRow
		Dim nlTranDTO As New NLtranDTO
		Dim dataReader As NullMappingDataReader = DirectCast(reader, NullMappingDataReader)
		With nlTranDTO
			.AnalysisCode1 = dataReader.GetString("analysis_code1")
			.AnalysisCode2 = dataReader.GetString("analysis_code2")
			.AnalysisCode3 = dataReader.GetString("analysis_code3")
			.BatchReference = dataReader.GetString("batch_reference")
			.CurrencyAmount = dataReader.GetDouble("currency_amount")
			.CurrencyCode = dataReader.GetString("currency_code")
			.CurrencyType = dataReader.GetString("currency_type")
			.Element1 = dataReader.GetString("element1")
			.Element2 = dataReader.GetString("element2")
			.Element3 = dataReader.GetString("element3")
			.Element4 = dataReader.GetString("element4")
			.Element5 = dataReader.GetString("element5")
			.ExchangeRate = dataReader.GetDouble("exchange_rate")
			.FromPeriod = dataReader.GetString("from_period")
			.HistoryRef = dataReader.GetString("history_ref")
			.JournalAmount = dataReader.GetDouble("journal_amount")
			.JournalDate = dataReader.GetDate("journal_date")
			.JournalDesc = dataReader.GetString("journal_desc")
			.JournalNumber = dataReader.GetString("journal_number")
			.Multidiv = dataReader.GetString("multidiv")
			.NlContra = dataReader.GetString("nl_contra")
			.Nlyear = dataReader.GetString("NLYear")
			.Origin = dataReader.GetString("origin")
			.PostDate = dataReader.GetDate("post_date")
			.Postingcode = dataReader.GetString("posting_code")
			.PreBaseAmt = dataReader.GetDouble("pre_base_amt")
			.PreReptAmt = dataReader.GetDouble("pre_rept_amt")
			.ReportAmount = dataReader.GetDouble("report_amount")
			.RevalueStatus = dataReader.GetString("revalue_status")
			.Seq = dataReader.GetString("seq")
			.Source1 = dataReader.GetString("source1")
			.Source2 = dataReader.GetString("source2")
			.Spare = dataReader.GetString("Spare")
			.TransPeriod = dataReader.GetString("trans_period")
			.TransactionDate = dataReader.GetDate("transaction_date")
			.TransactionGroup = dataReader.GetString("transaction_group")
			.VatCode = dataReader.GetString("vat_code")
			' Project and expense codes are mapped only when DA1170 is enabled, so those columns
			' are read only then.
			If ProjectConfig.DA1170 Then
				.ProjectCode = dataReader.GetString("project_code")
				.ExpRevCode = dataReader.GetString("expense_code")
			End If
		End With
		Return nlTranDTO
	End Function

End Class
