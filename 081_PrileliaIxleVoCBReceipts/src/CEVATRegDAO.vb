' Answers whether a VAT register row already exists for one transaction, matching on transaction
' number, source type, customer or supplier code, company and year-period together.
Imports Prilelia.IxleVo.Common.Types
Imports System.Data
Imports Prilelia.IxleVo.Common.Data
Imports Spring.Data.Common

Public Class CEVATRegDAO
  Inherits SageBaseDAO
  Implements ICEVATRegDAO

  ''' <summary>
  ''' Binds the DAO to the Manufacturing module of the base DAO.
  ''' </summary>
  Sub New()
    MyBase.New(SageModules.Manufacturing)
  End Sub

  Public Function Exist(ByVal company As String, ByVal tranNo As String, ByVal cussSupp As String, ByVal yearPeriod As String, ByVal transType As String) As Boolean Implements ICEVATRegDAO.Exist
    Try
      Dim sSQL As String
      Dim parameters As IDbParameters = AdoTemplate.CreateDbParameters()
      ' Null arguments are bound as empty strings, so a null value only matches rows holding an
      ' empty string.
      parameters.AddWithValue("tranNo", If(tranNo, String.Empty))
      parameters.AddWithValue("transType", If(transType, String.Empty))
      parameters.AddWithValue("cussSupp", If(cussSupp, String.Empty))
      parameters.AddWithValue("company", If(company, String.Empty))
      parameters.AddWithValue("yearPeriod", If(yearPeriod, String.Empty))
      ' ProjectConfig.DA0370 only picks which table name is queried; the filters and parameters
      ' are the same in both branches.
      If ProjectConfig.DA0370 Then
        sSQL = "select count(*) from " & FullTableName("cevatrgm") & " where transaction_no = " & ParameterName("tranNo") & " and source_type_1 = " & ParameterName("transType") & " and cust_supp_code = " & ParameterName("cussSupp") & " and company = " & ParameterName("company") & " and year_period_1 = " & ParameterName("yearPeriod")
        ' Any count above zero means a matching row exists.
        Return CInt(AdoTemplate.ExecuteScalar(CommandType.Text, sSQL, parameters)) > 0
      Else
        sSQL = "select count(*) from " & FullTableName("cevatregm") & " where transaction_no = " & ParameterName("tranNo") & " and source_type_1 = " & ParameterName("transType") & " and cust_supp_code = " & ParameterName("cussSupp") & " and company = " & ParameterName("company") & " and year_period_1 = " & ParameterName("yearPeriod")
        Return CInt(AdoTemplate.ExecuteScalar(CommandType.Text, sSQL, parameters)) > 0
      End If
    Catch ex As Exception
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Builds the placeholder through the provider, so the SQL uses the parameter syntax of whichever
  ''' database the AdoTemplate targets.
  ''' </summary>
  Private Function ParameterName(ByVal name As String) As String
    Return AdoTemplate.DbProvider.CreateParameterName(name)
  End Function
End Class
