' Price list lookups for the order-processing price tables. PriceListDAO holds the queries, and
' each subclass only supplies the table through TableName: OPPriceListDAO uses oplistm and
' POPriceListDAO uses polistm. Exists checks for a price list under any customer, and GetData
' lists the distinct price lists with no customer attached. POPriceListDAO adds a check for one
' account and price list pair. Both existence checks increment the inherited DataAccessed counter
' after querying.
Imports System.Data.Common
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.API.Framework

Namespace Data
    Public MustInherit Class PriceListDAO
        Inherits SageBaseDAO
        Implements IPriceListDAO

        Private Const _cacheName As String = "SageCompanyCache"
        Private Const _useTypeNameInCacheKey As Boolean = True

        ''' <summary>
        ''' Each subclass returns a FullTableName result here, and every query in this class formats
        ''' it into its SQL.
        ''' </summary>
        Protected MustOverride ReadOnly Property TableName() As String

        Public Sub New()
            MyBase.New(SageModules.Order_Processing)
        End Sub

        <Cache.CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)>
        Public Function Exists(ByVal priceList As String) As Boolean Implements IPriceListDAO.Exists
            Dim builder As Spring.Data.Common.IDbParametersBuilder = Me.CreateDbParametersBuilder()
            builder.Create().Name("price_list").Type(DbType.String).Value(priceList)
            Dim sql As String = String.Format("select count(*) from {0} where price_list=@price_list",
                                              TableName)
            ' ExecuteScalar returns Object, so this Integer assignment relies on implicit
            ' conversion.
            Dim count As Integer = AdoTemplate.ExecuteScalar(CommandType.Text, sql, builder.GetParameters())
            Me.DataAccessed += 1
            Return count > 0
        End Function

        ''' <summary>
        ''' Returns Nothing, not an empty list, when no rows qualify, so callers must test for
        ''' Nothing.
        ''' </summary>
        Public Function GetData() As List(Of PriceListDTO) Implements IPriceListDAO.GetData
            ' GROUP BY collapses rows that share the same four values into one entry. HAVING keeps
            ' only entries that have a non-blank description or currency code and an empty
            ' customer_code.
            Dim sql As String = "select customer_code, price_list, description, currency_code" &
                " from " & TableName &
                " group by customer_code, price_list, description, currency_code" &
                " having (RTRIM(description) <> '' or RTRIM(currency_code) <> '')" &
                " and customer_code = ''"

            Dim queryResults as DataSet = MyBase.GetData(sql)

            Dim result as New PriceListDTO
            Dim lstPriceList As New List(Of PriceListDTO)

            If queryResults.Tables(0).Rows.Count > 0 Then

                For Each row as DataRow in queryResults.Tables(0).Rows
                    ' Trailing spaces are trimmed. customer_code is selected but not copied into
                    ' the DTO.
                    result.PriceList = row("price_list").ToString.TrimEnd
                    result.Description = row("description").ToString.TrimEnd
                    result.CurrencyCode = row("currency_code").ToString.TrimEnd
                    lstPriceList.Add(result)
                    ' A fresh DTO is needed for each row. Without it, every list entry would be
                    ' the same object holding the last row's values.
                    result = New PriceListDTO
                Next

                Return lstPriceList
            Else
                Return Nothing
            End If

        End Function
    End Class

    Public Class OPPriceListDAO
        Inherits PriceListDAO


        Protected Overrides ReadOnly Property TableName() As String
            Get
                Return FullTableName("oplistm")
            End Get
        End Property
    End Class

    Public Class POPriceListDAO
        Inherits PriceListDAO
        Implements IPOPriceListDAO

#Region "Overrides"

        Protected Overrides ReadOnly Property TableName() As String
            Get
                Return FullTableName("polistm")
            End Get
        End Property

#End Region

#Region "IPriceListDAO Members"

        ''' <summary>
        ''' Narrower than Exists: the row must match both the account, which is bound to
        ''' customer_code, and the price list. Unlike Exists, this check is not marked for caching.
        ''' </summary>
        Public Function Exist(ByVal account As String, ByVal priceList As String) As Boolean Implements IPOPriceListDAO.Exist
            Dim builder As Spring.Data.Common.IDbParametersBuilder = Me.CreateDbParametersBuilder()
            builder.Create().Name("customer_code").Type(DbType.String).Value(account)
            builder.Create().Name("price_list").Type(DbType.String).Value(priceList)
            Dim sql As String = String.Format("select count(*) from {0} where customer_code=@customer_code and price_list=@price_list",
                                              TableName)
            Dim count As Integer = AdoTemplate.ExecuteScalar(CommandType.Text, sql, builder.GetParameters())
            Me.DataAccessed += 1
            Return count > 0
        End Function

#End Region

    End Class

End Namespace
