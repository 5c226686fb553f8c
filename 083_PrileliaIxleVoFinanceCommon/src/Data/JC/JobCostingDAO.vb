Imports Spring.Data.Generic
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Data.Framework
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Common.Configuration
Imports Prilelia.IxleVo.Common.Types.Extensions
Imports Prilelia.IxleVo.Common.Types

Namespace Data.JC
    ''' <summary>
    ''' Job Costing DAO
    ''' </summary>
    ''' <remarks>
    ''' 6.0 - POC [JobCostingDAO_POC] - Works
    ''' </remarks>
    Public Class JobCostingDAO
        Inherits SageBaseDAO
        Implements IJobCostingDAO
        ''' <summary>
        ''' Constructor; Set Module name for use in SageBaseDAO
        ''' </summary>
        Public Sub New()
            MyBase.New(SageModules.Financials)
        End Sub

        ''' <summary>
        ''' Method used to Get a Job Code
        ''' </summary>
        Public Function GetJobCode(ByVal jobcode As String) As JobCostingDTO Implements IJobCostingDAO.GetJobCode
            Try
                ' Single quotes are doubled so a code containing an apostrophe stays inside the
                ' literal. A Nothing code is searched as an empty string.
                Dim strSelectSql As String = "select * from " & FullTableName("jcmastm") & " where job_code = '" & If(jobcode, String.Empty).Replace("'", "''") & "'"

                Dim jobCodeDataSet As DataSet = GetData(strSelectSql)

                Dim jobcodeDetails As New JobCostingDTO
                ' With no matching row, an empty JobCostingDTO is returned, not Nothing. If
                ' several rows match, only the first is used.
                If jobCodeDataSet.Tables(0).Rows.Count > 0 Then
                    jobcodeDetails = BuildDTOJobCode(jobCodeDataSet.Tables(0).Rows(0))
                End If

                Return jobcodeDetails

            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Method used to Get a Expense Code
        ''' </summary>
        Public Function GetExpenseCode(ByVal expensecode As String) As JobCostingDTO Implements IJobCostingDAO.GetExpenseCode
            Try
                ' Same quoting and Nothing handling as GetJobCode.
                Dim strSelectSql As String = "select * from " & FullTableName("jcexpsm") & " where expense_code = '" & If(expensecode, String.Empty).Replace("'", "''") & "'"

                Dim expenseCodeDataSet As DataSet = GetData(strSelectSql)

                Dim expenseCodeDetails As New JobCostingDTO
                ' With no matching row, an empty JobCostingDTO is returned, not Nothing.
                If expenseCodeDataSet.Tables(0).Rows.Count > 0 Then
                    expenseCodeDetails = BuildDTOExpenseCode(expenseCodeDataSet.Tables(0).Rows(0))
                End If

                Return expenseCodeDetails

            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' This method is used to build a DTO for Job Codes
        ''' </summary>
        ''' <param name="row">The Data Row Containg the Job Code</param>
        ''' <returns>JobCostingDTO</returns>
        Private Function BuildDTOJobCode(ByVal row As DataRow) As JobCostingDTO

            Dim jc As New JobCostingDTO
            ' CStr throws on DBNull, so a null job_code fails here. The row mappers below instead
            ' read through NullMappingDataReader.
            jc.JobCode = CStr(row("job_code"))
            Return jc
        End Function

        ''' <summary>
        ''' This method is used to build a DTO for Expense Codes
        ''' </summary>
        ''' <param name="row">The Data Row Containg the Expense Code</param>
        ''' <returns>JobCostingDTO</returns>
        Private Function BuildDTOExpenseCode(ByVal row As DataRow) As JobCostingDTO

            Dim jc As New JobCostingDTO
            jc.ExpenseCode = CStr(row("expense_code"))
            ' A null kind throws here, as for expense_code.
            jc.Kind = CStr(row("kind"))
            Return jc
        End Function

        ''' <summary>
        ''' Method used to Get All Expense Codes
        ''' </summary>
        Public Function GetAllExpenseCodes() As IList(Of JobCostingDTO) Implements IJobCostingDAO.GetAllExpenseCodes
            Dim strSelectSql As String = "select * from " & FullTableName("jcexpsm")

            Dim jcMapper As New JobCodeExpenseRowMapper

            ' Returns every jcexpsm row, unfiltered and unordered. Only ExpenseCode and Kind are
            ' filled.
            Return MyBase.AdoTemplate.QueryWithRowMapper(Of JobCostingDTO)(System.Data.CommandType.Text, strSelectSql, jcMapper)

        End Function

        ''' <summary>
        ''' Method used to Get All Job Codes
        ''' </summary>
        Public Function GetAllJobCodes() As IList(Of JobCostingDTO) Implements IJobCostingDAO.GetAllJobCodes
            Dim strSelectSql As String = "select * from " & FullTableName("jcmastm")

            Dim jcMapper As New JobCodeRowMapper

            ' Returns every jcmastm row, unfiltered and unordered. Only JobCode is filled.
            Return MyBase.AdoTemplate.QueryWithRowMapper(Of JobCostingDTO)(System.Data.CommandType.Text, strSelectSql, jcMapper)

        End Function

        ''' <summary>
        ''' Little Private class; Map data back to DTO!!!
        ''' </summary>
        Private Class JobCodeRowMapper
            Implements IRowMapper(Of JobCostingDTO)

            Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As JobCostingDTO Implements IRowMapper(Of JobCostingDTO).MapRow

                Dim dbReader As NullMappingDataReader = reader
                Dim jc As New JobCostingDTO

                jc.JobCode = dbReader.GetString("job_code")

                Return jc
            End Function
        End Class

        ''' <summary>
        ''' Little Private class; Map data back to DTO!!!
        ''' </summary>
        Private Class JobCodeExpenseRowMapper
            Implements IRowMapper(Of JobCostingDTO)
            Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As JobCostingDTO Implements IRowMapper(Of JobCostingDTO).MapRow
                Dim dbReader As NullMappingDataReader = reader
                Dim jc As New JobCostingDTO

                jc.ExpenseCode = dbReader.GetString("expense_code")
                jc.Kind = dbReader.GetString("kind")

                Return jc

            End Function
        End Class

    End Class

End Namespace
