Imports Prilelia.API.Framework.Data
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Spring.Data.Generic

''' <summary>
''' The shared references of multi-company cash book saves (cbmcaudm): the next reference number
''' (eight zero-padded digits after the highest one used), the reference taken, and the run's
''' header with its receipts and payments totals. A reference's batches are those of the current
''' company whose analysis code holds it (CBMultiCompanyAnalysisDAO); they name no company, as the
''' batches of the company a connection opens do.
''' </summary>
Public Class CBMultiCompanyAuditDAO
    Inherits SageBaseDAO
    Implements IMultiCompanyReferenceNextNumber, IMultiCompanyAPIAudit

    Public Sub New()
        MyBase.New(SageModules.Cash)
    End Sub

    ''' <summary>
    ''' MAX over the stored references converts to a number and adds one, padded to eight digits.
    ''' For example, "00000041" becomes "00000042". An empty table gives NULL, which starts at
    ''' "00000001".
    ''' </summary>
    Public Function GetNextNumber() As String Implements IMultiCompanyReferenceNextNumber.GetNextNumber
        Dim last = AdoTemplate.ExecuteScalar(CommandType.Text, "select max(reference_id) from " & FullTableName("cbmcaudm"))
        Return (If(IsDBNull(last) OrElse last Is Nothing, 0, CLng(last)) + 1).ToString("00000000")
    End Function

    ''' <summary>Records a reference as taken, so the next number passes it.</summary>
    Public Function UpdateReferenceNumber(referenceId As String) As Boolean Implements IMultiCompanyAPIAudit.UpdateReferenceNumber
        ' The row holds only the reference, so its dated stays null. GetTransactions skips it
        ' until WriteAuditMultiCompanyHeader fills it in. True only when exactly one row was
        ' inserted.
        Return AdoTemplate.ExecuteNonQuery(CommandType.Text, "insert into " & FullTableName("cbmcaudm") & " (reference_id) values (@reference)", Reference(referenceId)) = 1
    End Function

    ''' <summary>A blank reference takes a new number on save; a given one must have been recorded.</summary>
    Public Function Validate(referenceId As String) As Boolean Implements IMultiCompanyAPIAudit.Validate
        ' A non-blank id is trimmed by Reference before matching. Any row counts, headed or not.
        Return String.IsNullOrWhiteSpace(referenceId) OrElse
            CInt(AdoTemplate.ExecuteScalar(CommandType.Text, "select count(*) from " & FullTableName("cbmcaudm") & " where reference_id = @reference", Reference(referenceId))) > 0
    End Function

    ''' <summary>
    ''' Fills in the row UpdateReferenceNumber created for this reference. True only when exactly
    ''' one row matched. A reference never recorded updates nothing and returns False.
    ''' </summary>
    Public Function WriteAuditMultiCompanyHeader(ByRef referenceID As String, [date] As Date, description As String, credits As Double, debits As Double) As Boolean Implements IMultiCompanyAPIAudit.WriteAuditMultiCompanyHeader
        Dim parameters = CreateDbParametersBuilder()
        parameters.Create().Name("dated").Type(DbType.DateTime).Value([date])
        parameters.Create().Name("description").Type(DbType.String).Value(If(description, ""))
        parameters.Create().Name("credits").Type(DbType.Double).Value(credits)
        parameters.Create().Name("debits").Type(DbType.Double).Value(debits)
        parameters.Create().Name("reference").Type(DbType.String).Value(referenceID)
        Return AdoTemplate.ExecuteNonQuery(CommandType.Text, "update " & FullTableName("cbmcaudm") &
            " set dated = @dated, description = @description, credits = @credits, debits = @debits where reference_id = @reference", parameters.GetParameters()) = 1
    End Function

    ''' <summary>
    ''' Only references whose header has been written (dated set) are listed, in reference order.
    ''' </summary>
    Public Function GetTransactions() As IList(Of MultiCompanyReferenceDTO) Implements IMultiCompanyAPIAudit.GetTransactions
        Return AdoTemplate.QueryWithRowMapperDelegate(CommandType.Text, "select * from " & FullTableName("cbmcaudm") & " where dated is not null order by reference_id",
                                                      Function(reader, rowNum) ToReference(reader)).ToList()
    End Function

    ''' <summary>
    ''' Unlike GetTransactions, this has no dated filter, so a recorded but unheaded reference is
    ''' still found. The same parameters object serves both queries.
    ''' </summary>
    Public Function GetMultiCompanyTransactionDetails(referenceId As String) As MultiCompanyReferenceDTO Implements IMultiCompanyAPIAudit.GetMultiCompanyTransactionDetails
        Dim parameters = Reference(referenceId)
        Dim result = AdoTemplate.QueryWithRowMapperDelegate(CommandType.Text, "select * from " & FullTableName("cbmcaudm") & " where reference_id = @reference",
                                                            Function(reader, rowNum) ToReference(reader), parameters).FirstOrDefault()
        ' With no header row, Nothing is returned and the batch lookup is skipped.
        If result IsNot Nothing Then
            ' Every cash book batch whose analysis3 holds this reference becomes one detail.
            ' Distinct means a batch with several marked rows appears once.
            result.Details.AddRange(AdoTemplate.QueryWithRowMapperDelegate(CommandType.Text, "select distinct batch_no from " & FullTableName("cbbatchm") & " where analysis3 = @reference",
                Function(reader, rowNum) New MultiCompanyReferenceDetailDTO With {.ReferenceNo3 = CType(reader, NullMappingDataReader).GetString("batch_no").TrimEnd()}, parameters))
        End If
        Return result
    End Function

    ''' <summary>
    ''' Shared by the insert, the validation and the lookups. Nothing becomes "", and the id is
    ''' trimmed on both sides before matching.
    ''' </summary>
    Private Function Reference(referenceId As String) As Spring.Data.Common.IDbParameters
        Dim parameters = CreateDbParametersBuilder()
        parameters.Create().Name("reference").Type(DbType.String).Value(If(referenceId, "").Trim())
        Return parameters.GetParameters()
    End Function

    ''' <summary>
    ''' Values read back are trimmed at the end only. A null dated is checked before GetDateTime is
    ''' called on it.
    ''' </summary>
    Private Shared Function ToReference(reader As IDataReader) As MultiCompanyReferenceDTO
        Dim row As NullMappingDataReader = reader
        Return New MultiCompanyReferenceDTO With {.ReferenceID = row.GetString("reference_id").TrimEnd(), .Description = row.GetString("description").TrimEnd(),
                                                 .Date = If(row.IsDBNull(row.GetOrdinal("dated")), Nothing, row.GetDateTime(row.GetOrdinal("dated")))}
    End Function
End Class
