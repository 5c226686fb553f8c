' Turns each nltranm result row into a TransactionDTO by column name.
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals

Imports Spring.Data
Imports Spring.Data.Generic
Imports System.Data

Namespace DAO
Public Class TransactionMapper
    Implements IRowMapper(Of TransactionDTO)

    Public Function MapRow(reader As IDataReader, rowNum As Integer) As TransactionDTO Implements IRowMapper(Of TransactionDTO).MapRow
        Dim res = New TransactionDTO
        ' The CType throws InvalidCastException unless the reader is a NullMappingDataReader. Each
        ' column read here must appear in TransactionWhereBuilder.BuildColumnList, or the lookup
        ' by name fails.
        Dim dr = CType(reader, NullMappingDataReader)
        res.Analysis1 = dr.GetString("analysis_code1")
        res.Analysis2 = dr.GetString("analysis_code2")
        res.Analysis3 = dr.GetString("analysis_code3")
        res.BatchReference = dr.GetString("batch_reference")
        res.Description = dr.GetString("journal_desc")
        res.JournalDate = dr.GetDate("journal_date")
        res.JournalNumber = dr.GetString("journal_number")
        res.Origin = dr.GetString("origin")
        res.PostedDate = dr.GetDate("post_date")
        res.PostingCode = dr.GetString("posting_code")
        res.TransactionDate = dr.GetDate("transaction_date")
        res.TransactionGroup = dr.GetString("transaction_group")
        res.TransactionPeriod = dr.GetString("trans_period")
        res.TransactionValue = dr.GetDouble("journal_amount")
        res.TransactionYear = dr.GetString("nlyear")
        res.VATCode = dr.GetString("vat_code")
        Return res
    End Function
End Class
End Namespace
