' Loads a purchase-ledger service record from poservm by service code into a POServiceDTO. When
' ProjectConfig.DA0512 is set, the query also outer-joins poservpgm for product groups d to f,
' with the join written one way for Oracle and another for other databases. The nested row mapper
' reads those columns only under the same setting. It must therefore receive the same
' ProjectConfig as the query, so that the columns it reads match the select list.
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Imports Prilelia.API.Framework.Data
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Interfaces


Public Class POServiceDAO
    Inherits SageBaseDAO
    Implements IPOServiceDAO




    Public Sub New()
        MyBase.New(SageModules.PurchaseLedger)
    End Sub


    Public Function GetData(ByVal serviceCode As String) As POServiceDTO Implements IPOServiceDAO.GetData
        Dim strSQL As String = "select t1.service,unit_code, cost , description, long_description, nl_category, " &
            "supplier_choice_1 , log_invoice_by_qty, grn_required, vat_type,goods_vat_indicato , " & _
            "product_group_a, product_group_b, product_group_c, buyer_id " & _
                                If(ProjectConfig.DA0512, " , t2.product_group_d, t2.product_group_e, t2.product_group_f ", String.Empty) & _
                                " from " & FullTableName("poservm") & " t1 "

        Dim dbParamsBuilder = CreateDbParametersBuilder()
        ' The service code has trailing spaces trimmed before it is bound; it is the single
        ' parameter for every query variant.
        dbParamsBuilder.Create.Name("service_code").Type(DbType.String).Value(serviceCode.TrimEnd)

        If ProjectConfig.DA0512 Then
            ' Oracle gets the (+) outer join syntax and a named @service_code marker, and other
            ' databases get LEFT JOIN and a positional ?; either outer join keeps a service that
            ' has no poservpgm row.
            If IsOracle Then
                strSQL &= String.Format(", {0} t2 where t1.service = t2.service(+)", FullTableName("poservpgm")) & " and t1.service = @service_code"
            Else
                strSQL &= " left join " + String.Format("{0} t2 on t1.service = t2.service", FullTableName("poservpgm")) + " where t1.service = ?"
            End If
        Else
            strSQL += " where service = ?"
        End If

        ' ProjectConfig is passed on so that MapRow reads product_group_d to f exactly when the
        ' query selected them.
        Dim row As New POServiceRowMapper
        row.ProjectConfig = ProjectConfig
        Return MyBase.AdoTemplate.QueryForObject(Of POServiceDTO)(CommandType.Text, strSQL, row, dbParamsBuilder.GetParameters())
    End Function


    Private Class POServiceRowMapper
        Implements Spring.Data.Generic.IRowMapper(Of POServiceDTO)

        Public Property ProjectConfig As IProjectConfiguration
        Public Function MapRow(rowReader As IDataReader, rowNum As Integer) As POServiceDTO Implements Spring.Data.Generic.IRowMapper(Of POServiceDTO).MapRow
            Dim reader As NullMappingDataReader = rowReader

            Dim dto As New POServiceDTO
            With dto
                .ItemCode = APIUtils.StrBlkIfNull(reader.GetString("service"))
                .UnitCode = reader.GetString("unit_code").TrimEnd
                .Cost = reader.GetDouble("cost")
                .Description = reader.GetString("description").TrimEnd
                .LongDescription = reader.GetString("long_description").TrimEnd
                .NLCategory = reader.GetString("nl_category").TrimEnd
                .Supplier = reader.GetString("supplier_choice_1").TrimEnd
                ' Only an exact Y after trimming gives True; any other value, including blank,
                ' gives False.
                .LogInvoiceByQty = reader.GetString("log_invoice_by_qty").TrimEnd = "Y"
                .GRNRequired = reader.GetString("grn_required").TrimEnd = "Y"
                .VatType = reader.GetString("vat_type").TrimEnd
                .GoodsVatIndicator = reader.GetString("goods_vat_indicato").TrimEnd
                .ProductGroupA = reader.GetString("product_group_a").TrimEnd
                .ProductGroupB = reader.GetString("product_group_b").TrimEnd
                .ProductGroupC = reader.GetString("product_group_c").TrimEnd
                .BuyerID = reader.GetString("buyer_id").TrimEnd

                ' AnalysisD to F are set only in this branch and otherwise keep the DTO's own
                ' defaults.
                If ProjectConfig.DA0512 Then
                    If Not (IsDBNull(reader.GetString("product_group_d"))) Then
                        .AnalysisD = reader.GetString("product_group_d")
                        .AnalysisE = reader.GetString("product_group_e")
                        .AnalysisF = reader.GetString("product_group_f")
                    End If
                End If
            End With

            Return dto
        End Function
    End Class

End Class
