' Data access for the Projects module. PRExpRevDAO creates, updates and reads expense/revenue code
' rows in prerm. PRIntDDAO and PRIntGDAO read integration rows from pridm and prigm, and
' PRPartialValidDAO checks prvtm for a project, type and expense code combination. Each class
' builds parameterised SQL against FullTableName and runs it through AdoTemplate, mapping rows
' with a private IRowMapper that casts the reader to NullMappingDataReader. PRExpRevDAO.GetAllData
' needs its CodeStructureProvider assigned first, and the integration lookups carry a cache
' attribute keyed by their parameters.
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.PR
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.API.Framework.Data
Imports System.Data
Imports System.Data.SqlTypes

Namespace Data.PR
    Public Class PRExpRevDAO
        Inherits SageBaseDAO
        Implements IPRExpRevDAO

        Public Sub New()
            MyBase.New(SageModules.Projects)
        End Sub

        ''' <summary>
        ''' Must be assigned before GetAllData is called, because that method dereferences it to get
        ''' the expense code length. The other methods in this class do not use it.
        ''' </summary>
        Private _CodeStructureProvider As ICodeStructureProvider
        Public Property CodeStructureProvider() As ICodeStructureProvider Implements IPRExpRevDAO.CodeStructureProvider
            Get
                Return _CodeStructureProvider
            End Get
            Set(ByVal value As ICodeStructureProvider)
                _CodeStructureProvider = value
            End Set
        End Property

        ''' <summary>
        ''' All nine values are trimmed of trailing whitespace before binding. Any exception is
        ''' caught and reported only as a False return, including a NullReferenceException from
        ''' calling TrimEnd on a property that is Nothing, so the caller gets no detail about the
        ''' failure.
        ''' </summary>
        Public Function Insert(ByVal prExpRevDTO As PRExpRevDTO) As Boolean Implements IPRExpRevDAO.Insert
            Try
                Dim builder As Spring.Data.Common.IDbParametersBuilder = Me.CreateDbParametersBuilder()

                With builder
                    .Create().Name("active_periods1").Type(DbType.String).Value(prExpRevDTO.ActivePeriods1.TrimEnd)
                    .Create().Name("active_periods2").Type(DbType.String).Value(prExpRevDTO.ActivePeriods2.TrimEnd)
                    .Create().Name("chargeable").Type(DbType.String).Value(prExpRevDTO.Chargeable.TrimEnd)
                    .Create().Name("description").Type(DbType.String).Value(prExpRevDTO.Description.TrimEnd)
                    .Create().Name("exp_rev_ind").Type(DbType.String).Value(prExpRevDTO.ExpRevInd.TrimEnd)
                    .Create().Name("expense_group").Type(DbType.String).Value(prExpRevDTO.ExpenseGroup.TrimEnd)
                    .Create().Name("int_analysis1").Type(DbType.String).Value(prExpRevDTO.IntAnalysis1.TrimEnd)
                    .Create().Name("int_analysis2").Type(DbType.String).Value(prExpRevDTO.IntAnalysis2.TrimEnd)
                    .Create().Name("code").Type(DbType.String).Value(prExpRevDTO.Code.TrimEnd)
                End With

                ' The column list and the placeholders appear in the same order. A column added to
                ' one must also be added to the other and to the builder above.
                Dim sql As String = "INSERT INTO " & FullTableName("prerm") & _
                    " (active_periods1,active_periods2,chargeable,description,exp_rev_ind,expense_group,int_analysis1,int_analysis2,code) VALUES " & _
                    "(@active_periods1,@active_periods2,@chargeable,@description,@exp_rev_ind,@expense_group,@int_analysis1,@int_analysis2,@code)"

                AdoTemplate.ExecuteNonQuery(CommandType.Text, sql, builder.GetParameters)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Rewrites every column except code, which serves as the row key in the WHERE clause.
        ''' Returns True whenever the statement runs without error, even if no row has that code,
        ''' because the affected-row count is not checked.
        ''' </summary>
        Public Function Update(ByVal prExpRevDTO As PRExpRevDTO) As Boolean Implements IPRExpRevDAO.Update
            Try
                Dim builder As Spring.Data.Common.IDbParametersBuilder = Me.CreateDbParametersBuilder()

                With builder
                    .Create().Name("active_periods1").Type(DbType.String).Value(prExpRevDTO.ActivePeriods1.TrimEnd)
                    .Create().Name("active_periods2").Type(DbType.String).Value(prExpRevDTO.ActivePeriods2.TrimEnd)
                    .Create().Name("chargeable").Type(DbType.String).Value(prExpRevDTO.Chargeable.TrimEnd)
                    .Create().Name("description").Type(DbType.String).Value(prExpRevDTO.Description.TrimEnd)
                    .Create().Name("exp_rev_ind").Type(DbType.String).Value(prExpRevDTO.ExpRevInd.TrimEnd)
                    .Create().Name("expense_group").Type(DbType.String).Value(prExpRevDTO.ExpenseGroup.TrimEnd)
                    .Create().Name("int_analysis1").Type(DbType.String).Value(prExpRevDTO.IntAnalysis1.TrimEnd)
                    .Create().Name("int_analysis2").Type(DbType.String).Value(prExpRevDTO.IntAnalysis2.TrimEnd)
                    ' code is bound last, but it is still required because it feeds the WHERE
                    ' clause.
                    .Create().Name("code").Type(DbType.String).Value(prExpRevDTO.Code.TrimEnd)
                End With

                Dim sql As String = "Update " & FullTableName("prerm") & _
                    " set active_periods1=@active_periods1, " & _
                    " active_periods2=@active_periods2, " & _
                    " chargeable=@chargeable, " & _
                    "  description=@description, " & _
                    " exp_rev_ind=@exp_rev_ind, " & _
                    " expense_group=@expense_group, " & _
                    " int_analysis1=@int_analysis1, int_analysis2=@int_analysis2 where code = @code"
                AdoTemplate.ExecuteNonQuery(CommandType.Text, sql, builder.GetParameters)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The parameter is declared with size 20. Spring's QueryForObject expects exactly one row,
        ''' so a missing or duplicated code surfaces as an exception rather than as Nothing.
        ''' </summary>
        Public Function GetData(ByVal expCode As String) As PRExpRevDTO Implements IPRExpRevDAO.GetData
            Dim sql As String = "select * from " & FullTableName("prerm") & " where code = @expCode"
            Return AdoTemplate.QueryForObject(Of PRExpRevDTO)(CommandType.Text, sql,
                                                      New ExpRevRowMapper, "expCode", DbType.String, 20, expCode)
        End Function

        Public Function GetAllData(ByVal exp_rev_ind As String) As IList(Of PRExpRevDTO) Implements IPRExpRevDAO.GetAllData
            Dim builder As Spring.Data.Common.IDbParametersBuilder = Me.CreateDbParametersBuilder()
            builder.Create().Name("exp_rev_ind").Type(DbType.String).Value(exp_rev_ind)
            ' Returns only codes whose length equals the configured expense code length. For
            ' example, a CodeLength of 6 keeps 'TRAVEL' and drops 'TRAV'. The length is an integer
            ' taken from the provider and concatenated into the SQL, while exp_rev_ind stays a
            ' bound parameter.
            Dim sql As String = "select * from " & FullTableName("prerm") & " where exp_rev_ind = @exp_rev_ind and len(code)=" & CodeStructureProvider.GetPRExpenseCode().CodeLength
            Return AdoTemplate.QueryWithRowMapper(Of PRExpRevDTO)(CommandType.Text, sql,
                                                                  New ExpRevRowMapper, builder.GetParameters())
        End Function

        Private Class ExpRevRowMapper
            Implements Spring.Data.Generic.IRowMapper(Of PRExpRevDTO)

            ''' <summary>
            ''' Copies the same nine columns that Insert and Update write, so a DTO read here holds
            ''' every field those methods bind.
            ''' </summary>
            Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As PRExpRevDTO Implements Spring.Data.Generic.IRowMapper(Of PRExpRevDTO).MapRow
                Dim nullReader As NullMappingDataReader = DirectCast(reader, NullMappingDataReader)
                Dim expRevDTO As New PRExpRevDTO
                With expRevDTO
                    .ActivePeriods1 = nullReader.GetString("active_periods1")
                    .ActivePeriods2 = nullReader.GetString("active_periods2")
                    .Chargeable = nullReader.GetString("chargeable")
                    .Code = nullReader.GetString("code")
                    .Description = nullReader.GetString("description")
                    .ExpenseGroup = nullReader.GetString("expense_group")
                    .ExpRevInd = nullReader.GetString("exp_rev_ind")
                    .IntAnalysis1 = nullReader.GetString("int_analysis1")
                    .IntAnalysis2 = nullReader.GetString("int_analysis2")
                End With
                Return expRevDTO
            End Function

        End Class

    End Class

    ''' <summary>
    ''' Looks up one pridm integration row by integration code, component and item codes. Each
    ''' public overload delegates to InternalGetData.
    ''' </summary>
    Public Class PRIntDDAO
        Inherits SageBaseDAO
        Implements IPRIntDDAO

        Private Const _cacheName As String = "SageCompanyCache"
        Private Const _useTypeNameInCacheKey As Boolean = True

        Public Sub New()
            MyBase.New(SageModules.Projects)
        End Sub


        ''' <summary>
        ''' The three-argument form leaves item_code_2 out of the filter, so a row with any
        ''' item_code_2 value can match.
        ''' </summary>
        <Cache.CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)>
        Public Function GetData(ByVal code As String, ByVal component As String, ByVal itemcode1 As String) As PRIntDDTo Implements IPRIntDDAO.GetData
            Return InternalGetData(code, component, itemcode1)
        End Function

        <Cache.CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)>
        Public Function GetData(ByVal code As String, ByVal component As String, ByVal itemcode1 As String, ByVal itemcode2 As String) As PRIntDDTo Implements IPRIntDDAO.GetData
            Return InternalGetData(code, component, itemcode1, itemcode2)
        End Function

        ''' <summary>
        ''' TrimEnd is called on every argument, so none of them may be Nothing. itemcode2 defaults
        ''' to empty. When it trims to empty (for example '   '), both the item_code_2 parameter and
        ''' its WHERE clause are omitted, which keeps the placeholders and the bound parameters in
        ''' step.
        ''' </summary>
        Private Function InternalGetData(ByVal code As String, ByVal component As String, ByVal itemcode1 As String, Optional ByVal itemcode2 As String = "") As PRIntDDTo
            ' The counter is incremented each time this body runs, before the database is queried.
            Me.DataAccessed += 1

            Dim builder As Spring.Data.Common.IDbParametersBuilder = Me.CreateDbParametersBuilder()
            With builder
                .Create().Name("integration_code").Type(DbType.String).Value(code.TrimEnd)
                .Create().Name("component").Type(DbType.String).Value(component.TrimEnd)
                .Create().Name("item_code_1").Type(DbType.String).Value(itemcode1.TrimEnd)
                If itemcode2.TrimEnd <> "" Then
                    .Create().Name("item_code_2").Type(DbType.String).Value(itemcode2.TrimEnd)
                End If
            End With

            Dim sql As String = "select * from " & FullTableName("pridm") & " where integration_code = @integration_code" _
                   & " and component = @component" _
                   & " and item_code_1 = @item_code_1" _
                   & IIf(itemcode2.TrimEnd <> "", " and item_code_2 = @item_code_2", "")
            ' QueryForObject needs exactly one row. Without an item_code_2 filter, several rows
            ' that share the first three keys would make the call fail.
            Return AdoTemplate.QueryForObject(Of PRIntDDTo)(CommandType.Text, sql, _
                                                          New PRIntDRowMapper, builder.GetParameters())

        End Function


        Private Class PRIntDRowMapper
            Implements Spring.Data.Generic.IRowMapper(Of PRIntDDTo)

            Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As PRIntDDTo Implements _
            Spring.Data.Generic.IRowMapper(Of PRIntDDTo).MapRow
                Dim mappingDataReader As NullMappingDataReader = DirectCast(reader, NullMappingDataReader)
                Dim result As New PRIntDDTo
                With result
                    .Component = mappingDataReader.GetString("component")
                    .IntegrationCode = mappingDataReader.GetString("integration_code")
                    .ItemCode1 = mappingDataReader.GetString("item_code_1")
                    .ItemCode2 = mappingDataReader.GetString("item_code_2")
                    .PartGlCode = mappingDataReader.GetString("part_gl_code")
                End With
                Return result
            End Function
        End Class

    End Class

    ''' <summary>
    ''' Reads prigm integration headers by integration code, either as an existence check or as a
    ''' full row.
    ''' </summary>
    Public Class PRIntGDAO
        Inherits SageBaseDAO
        Implements IPRIntGDAO

        Private Const _cacheName As String = "SageCompanyCache"
        Private Const _useTypeNameInCacheKey As Boolean = True

        ''' <summary>
        ''' Protected, so only derived classes can invoke this constructor directly.
        ''' </summary>
        Protected Sub New()
            MyBase.New(SageModules.Projects)
        End Sub

        ''' <summary>
        ''' Counts the rows for the code. Unlike GetData, it does not increment DataAccessed.
        ''' </summary>
        <Cache.CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)>
        Public Function Exist(ByVal integrationCode As String) As Boolean Implements IPRIntGDAO.Exist
            Dim builder As Spring.Data.Common.IDbParametersBuilder = Me.CreateDbParametersBuilder()
            builder.Create().Name("inteCode").Type(DbType.String).Value(integrationCode)
            Dim sql As String = "select count(*) from " + FullTableName("prigm") + " where integration_code = @inteCode"
            Return CInt(AdoTemplate.ExecuteScalar(CommandType.Text, sql, builder.GetParameters())) > 0
        End Function

        ''' <summary>
        ''' The integration code parameter is declared with size 4, and QueryForObject expects
        ''' exactly one matching row.
        ''' </summary>
        <Cache.CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)>
        Public Function GetData(ByVal integrationCode As String) As PRIntGDTo Implements IPRIntGDAO.GetData
            Me.DataAccessed += 1

            Dim sql As String = "select * from " & FullTableName("prigm") & " where integration_code=@integration_code"
            Return AdoTemplate.QueryForObject(Of PRIntGDTo)(CommandType.Text, sql, _
                         New PRIntGRowMapper, "integration_code", DbType.String, 4, integrationCode)

        End Function

        ''' <summary>
        ''' Copies 26 columns: the description and code, the exp_ and proj_ fields, mask1 to mask9
        ''' and spare1 to spare6.
        ''' </summary>
        Private Class PRIntGRowMapper
            Implements Spring.Data.Generic.IRowMapper(Of PRIntGDTo)

            Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As PRIntGDTo Implements _
            Spring.Data.Generic.IRowMapper(Of PRIntGDTo).MapRow
                Dim mappingDataReader As NullMappingDataReader = DirectCast(reader, NullMappingDataReader)
                Dim result As New PRIntGDTo
                With result
                    .Description = mappingDataReader.GetString("description")
                    .IntegrationCode = mappingDataReader.GetString("integration_code")
                    .ExpAnalysis = mappingDataReader.GetString("exp_analysis")
                    .ExpCode = mappingDataReader.GetString("exp_code")
                    .ExpGroup = mappingDataReader.GetString("exp_group")
                    .ExpType = mappingDataReader.GetString("exp_type")
                    .Mask1 = mappingDataReader.GetString("mask1")
                    .Mask2 = mappingDataReader.GetString("mask2")
                    .Mask3 = mappingDataReader.GetString("mask3")
                    .Mask4 = mappingDataReader.GetString("mask4")
                    .Mask5 = mappingDataReader.GetString("mask5")
                    .Mask6 = mappingDataReader.GetString("mask6")
                    .Mask7 = mappingDataReader.GetString("mask7")
                    .Mask8 = mappingDataReader.GetString("mask8")
                    .Mask9 = mappingDataReader.GetString("mask9")
                    .ProjAnalysis = mappingDataReader.GetString("proj_analysis")
                    .ProjCode = mappingDataReader.GetString("proj_code")
                    .ProjCostCentre = mappingDataReader.GetString("proj_cost_centre")
                    .ProjStatus = mappingDataReader.GetString("proj_status")
                    .ProjType = mappingDataReader.GetString("proj_type")
                    .Spare1 = mappingDataReader.GetString("spare1")
                    .Spare2 = mappingDataReader.GetString("spare2")
                    .Spare3 = mappingDataReader.GetString("spare3")
                    .Spare4 = mappingDataReader.GetString("spare4")
                    .Spare5 = mappingDataReader.GetString("spare5")
                    .Spare6 = mappingDataReader.GetString("spare6")
                End With
                Return result
            End Function
        End Class

    End Class

    ''' <summary>
    ''' Checks whether a project, type code and expense code combination has a row in prvtm.
    ''' </summary>
    Public Class PRPartialValidDAO
        Inherits SageBaseDAO
        Implements IPRPartialValidDAO

        Public Sub New()
            MyBase.New(SageModules.Projects)
        End Sub

        ''' <summary>
        ''' True when at least one row matches all three values.
        ''' </summary>
        Public Function Exist(ByVal type As String, ByVal project As String, ByVal expenseCode As String) As Boolean Implements IPRPartialValidDAO.Exist
            Dim sql As String = "select count(*) from " & FullTableName("prvtm") & " where project = @project" & _
                                " and type_code = @type_code and expense_code=@expense_code"

            Dim builder As Spring.Data.Common.IDbParametersBuilder = Me.CreateDbParametersBuilder()
            With builder
                ' Declared sizes are 20 for project, 1 for type_code and 20 for expense_code.
                .Create().Name("project").Type(DbType.String).Size(20).Value(project)
                .Create().Name("type_code").Type(DbType.String).Size(1).Value(type)
                .Create().Name("expense_code").Type(DbType.String).Size(20).Value(expenseCode)
            End With

            Return CInt(AdoTemplate.ExecuteScalar(CommandType.Text, sql, builder.GetParameters())) > 0
        End Function
    End Class
End Namespace
