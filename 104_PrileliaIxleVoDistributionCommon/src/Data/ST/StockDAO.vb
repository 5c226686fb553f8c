Imports System.Collections.Generic
Imports System.Data
Imports System.Text
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Common.Data.ST
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.ST
Imports Spring.Data
Imports Spring.Data.Common
Imports Spring.Data.Generic

Namespace Data.ST

    Partial Public Class StockDAO
        Inherits MasterCodeDAO(Of StockDTO, StockCodeBrowseDTO)
        Implements IStockDAO


        Protected Sub New()
            MyBase.New(SageModules.ST)
        End Sub

#Region " Properties "

        Public Property SttechDAO As ISttechDAO

        Public Property StockEMDAO As IStockEMDAO

        Public Property StockpgDAO As IStockpgDAO

        Public Property STPRExDAO As ISTPRExDAO

        Public Property StockBinDAO As IStockBinDAO

        Protected Property stockParams As DbParameters

#End Region

#Region " Constants "

        Protected Overrides ReadOnly Property MasterTableName As String
            Get
                Return MyBase.FullTableName("stockm")
            End Get
        End Property

        Protected ReadOnly Property StockEM As String
            Get
                Return MyBase.FullTableName("stockem")
            End Get
        End Property

        Protected ReadOnly Property StockxPGM As String
            Get
                Return MyBase.FullTableName("stockxpgm")
            End Get
        End Property

        Protected ReadOnly Property STtechM As String
            Get
                Return MyBase.FullTableName("sttechm")
            End Get
        End Property

        Protected ReadOnly Property STprexm As String
            Get
                Return MyBase.FullTableName("stprexm")
            End Get
        End Property

#End Region

#Region " GetData "
        ''' <summary>
        ''' Returns the Stock for the supplied key
        ''' </summary>
        ''' <param name="dto">StockDTO containing Key</param>
        ''' <returns>StockDTO</returns>
        Public Overrides Function GetData(ByVal dto As StockDTO) As StockDTO Implements IStockDAO.GetData
            ' A blank key returns Nothing without querying.
            If String.IsNullOrWhiteSpace(dto.Key) Then Return Nothing

            ' Add expense column if PR_INSTAL is set to "YES"
            Dim expense As String = String.Empty
            If SageConfig.GetString("PR_INSTAL") = "YES" Then
                ' e.expense is only valid when the STPREXM join below adds alias "e". Both depend
                ' on the same PR_INSTAL test, so the two must change together.
                expense = " ,e.expense "
            End If

            ' Start building SQL to return row from STOCKM
            Dim sql As String = "select * " & expense.TrimEnd & " from " & MasterTableName & " a"

            ' Add NOLOCK hint to speed up SELECT 
            If UseNOLOCKforGetData And Not IsOracle And Not IsInformix Then
                ' The hint is SQL Server syntax and is only added when the database is neither
                ' Oracle nor Informix. It must follow the alias "a" and come before the joins
                ' below.
                sql = sql & " with (NOLOCK) "
            End If

            ' get lead time and safety stock from Stockem (ST.C)
            ' in Sage version is 6.0 or higher key into table on Warehouse and Productnumber
            ' in Sage version is 5.2 or lower key into table on Whproduct field from Stockpg
            If SageConfig.Sage500Version >= 6 Then
                sql &= " LEFT OUTER JOIN " & StockEM & " b on a.warehouse = b.warehouse and a.product = b.product "
            Else
                ' Before version 6 the linked row keys on one combined whproduct field, with the
                ' warehouse in characters 1-2 and the product in characters 3-26.
                sql &= " LEFT OUTER JOIN " & StockEM & " b on a.warehouse = substring(b.whproduct,1,2) and a.product = substring(b.whproduct,3,24) "
            End If

            ' get product group from Stockxpgm (ST.F)
            sql &= " LEFT OUTER JOIN " & StockxPGM & " c on a.warehouse = c.warehouse and a.product = c.product "

            ' get secondary location from Prexm (PR.X)
            If SageConfig.GetString("PR_INSTAL") = "YES" Then
                If SageConfig.Sage500Version >= 6 Then
                    sql &= " LEFT OUTER JOIN " & STprexm & " e on a.warehouse = e.warehouse and a.product = e.product "
                Else
                    sql &= " LEFT OUTER JOIN " & STprexm & " e on a.warehouse = substring(e.whproduct,1,2) and a.product = substring(e.whproduct,3,24) "
                End If
            End If


            ' The key holds the warehouse in characters 1-2 and the product in characters 3-22.
            ' For example, "01ABC  " gives warehouse '01' and product 'ABC'. Single quotes are
            ' doubled because the values are placed straight into the SQL.
            sql = sql & " where a.warehouse = '" & Replace(Mid(dto.Key, 1, 2), "'", "''") & "' and a.product = '" & Replace(Mid(dto.Key, 3, 20).TrimEnd, "'", "''") & "'"

            Dim mapper As DTOMapper(Of StockDTO) = New DTOMapper(Of StockDTO)(GetDBHelper())

            ' A key with no stored item gives Nothing (IMasterRecordDAO): the item is new.
            Try
                Return AdoTemplate.QueryForObject(CommandType.Text, sql, mapper)
            Catch ex As Spring.Dao.EmptyResultDataAccessException
                Return Nothing
            End Try

        End Function


        Public Overrides Function GetData(keys As List(Of String)) As IEnumerable(Of StockDTO)

            Dim isFirst As Boolean = True

            ' Add expense column if PR_INSTAL is set to "YES"
            Dim expense As String = String.Empty
            If SageConfig.GetString("PR_INSTAL") = "YES" Then
                expense = " ,e.expense "
            End If

            ' Start building SQL to return row from STOCKM
            Dim sql As String = "select * " & expense.TrimEnd & " from " & MasterTableName

            ' get lead time and safety stock from Stockem (ST.C)
            ' in Sage version is 6.0 or higher key into table on Warehouse and Productnumber
            ' in Sage version is 5.2 or lower key into table on Whproduct field from Stockpg
            If SageConfig.Sage500Version >= 6 Then
                sql &= " a LEFT OUTER JOIN " & StockEM & " b on a.warehouse = b.warehouse and a.product = b.product "
            Else
                sql &= " a LEFT OUTER JOIN " & StockEM & " b on a.warehouse = substring(b.whproduct,1,2) and a.product = substring(b.whproduct,3,24) "
            End If

            ' get product group from Stockxpgm (ST.F)
            sql &= " LEFT OUTER JOIN " & StockxPGM & " c on a.warehouse = c.warehouse and a.product = c.product "

            ' get secondary location from Prexm (PR.X)
            If SageConfig.GetString("PR_INSTAL") = "YES" Then
                If SageConfig.Sage500Version >= 6 Then
                    sql &= " LEFT OUTER JOIN " & STprexm & " e on a.warehouse = e.warehouse and a.product = e.product "
                Else
                    sql &= " LEFT OUTER JOIN " & STprexm & " e on a.warehouse = substring(e.whproduct,1,2) and a.product = substring(e.whproduct,3,24) "
                End If
            End If


            ' Each key is matched against warehouse concatenated with product, so a key must equal
            ' that concatenation exactly, including any padding in the columns.
            sql = sql & " where a.warehouse + a.product in ("

            Dim keysList As String = String.Empty

            Dim result As List(Of StockDTO) = New List(Of StockDTO)

            Dim mapper As DTOMapper(Of StockDTO) = New DTOMapper(Of StockDTO)(GetDBHelper())

            For Each lst As List(Of String) In SplitIntoChuncks(keys)

                For Each key As String In lst
                    If Not isFirst Then
                        keysList = keysList & ","
                    End If
                    keysList = keysList & "'" & Replace(key, "'", "''") & "'"
                    isFirst = False
                Next

                ' One query runs per chunk, and rows are appended in chunk order. With no keys, no
                ' query runs and an empty list is returned.
                result.AddRange(AdoTemplate.QueryWithRowMapper(Of StockDTO)(CommandType.Text, sql & keysList & ") ", mapper))
                ' Reset so the next chunk's IN list starts without a leading comma or earlier
                ' keys.
                isFirst = True
                keysList = String.Empty
            Next

            Return result

        End Function

        Protected Function SplitIntoChuncks(values As List(Of String)) As List(Of List(Of String))
            Dim result As List(Of List(Of String)) = New List(Of List(Of String))
            ' Keys are sent in chunks of at most 500 so each IN list stays bounded. For example,
            ' 1201 keys give chunks of 500, 500 and 201. An empty list gives no chunks.
            For i As Integer = 0 To values.Count - 1 Step 500
                result.Add(values.GetRange(i, Math.Min(500, values.Count - i)))
            Next
            Return result
        End Function

#End Region

#Region " Exists "
        ''' <summary>
        ''' Returns whether the Stock for the supplied key exists
        ''' </summary>
        ''' <param name="dto">StockDTO containing Key</param>
        ''' <returns>True if the Stock exists</returns>
        Public Overrides Function Exists(ByVal dto As StockDTO) As Boolean
            ' Start building SQL to count rows in STOCKM
            Dim sql As String = "select count(*) from " & MasterTableName & " where warehouse = '" & Replace(Mid(dto.Key, 1, 2), "'", "''") & "' and product = '" & Replace(Mid(dto.Key, 3, 20), "'", "''") & "'"
            ' Any matching row counts as existing, including duplicates.
            Return AdoTemplate.ExecuteScalar(CommandType.Text, sql) > 0
        End Function
#End Region

#Region " Insert/Update "

        Protected Overrides Function InsertRow(ByVal tableName As String, masterTableDTO As StockDTO, changedFields As MasterTablesUpdateResults) As Boolean
            MyBase.InsertRow(tableName, masterTableDTO, changedFields)
            ' The bin row is written only on the STOCKM pass and only when it is new, after the
            ' master row has been inserted.
            If tableName = MasterTableName AndAlso CType(masterTableDTO.Stockbin, BusinessDTO).IsNew Then
                StockBinDAO.Insert(masterTableDTO.Stockbin)
            End If
            Return True
        End Function

        Protected Overrides Function UpdateRow(ByVal tableName As String, masterTableDTO As StockDTO, changedFields As MasterTablesUpdateResults) As Integer
            Dim recordsAffectedCounter As Integer = MyBase.UpdateRow(tableName, masterTableDTO, changedFields)
            ' A new bin is inserted even when the master row is being updated rather than
            ' inserted.
            If tableName = MasterTableName AndAlso CType(masterTableDTO.Stockbin, BusinessDTO).IsNew Then
                StockBinDAO.Insert(masterTableDTO.Stockbin)
            End If
            Return recordsAffectedCounter
        End Function

        Protected Overrides Function SaveThisTable(ByVal tableName As String, masterTableDTO As StockDTO) As Boolean
            'This function was overridden to cancel the STTECHM update if the PageNumber
            'property is blank.
            If tableName = STtechM AndAlso String.IsNullOrWhiteSpace(masterTableDTO.STTech.PageNumber) Then
                Return False
            Else
                Return True
            End If

        End Function

#End Region

#Region " Delete "
        ''' <summary>
        ''' Deletes the Stock record for the supplied key
        ''' </summary>
        ''' <param name="dto">StockDTO containing Key</param>
        ''' <remarks>
        ''' Overridden here to add the following processing
        ''' - delete from STTech (ST.P)
        ''' - delete from StockEM (ST.C)
        ''' - delete from StockPG (ST.F)
        ''' - Delete from STPRex (PR.X)
        ''' </remarks>		
        Public Overloads Overrides Sub Delete(ByVal dto As StockDTO)

            Dim key As String = dto.Key

            ' The master row is deleted first; the related rows below are removed by the same
            ' warehouse and product.
            Dim sql As String = "delete " & MasterTableName & " where warehouse = '" & Replace(Mid(key, 1, 2), "'", "''") & "' and product = '" & Replace(Mid(key, 3, 20), "'", "''") & "'"

            AdoTemplate.ExecuteScalar(CommandType.Text, sql)

            ' The technical row is only deleted when a page number is set. It is left-padded to
            ' three characters, so "7" becomes "007".
            If dto.STTech.PageNumber IsNot Nothing Then
                SttechDAO.Delete(Mid(key, 1, 2), Mid(key, 3, 20), dto.STTech.PageNumber.PadLeft(3, "0"c))
            End If
            StockEMDAO.Delete(Mid(key, 1, 2), Mid(key, 3, 20))
            StockpgDAO.Delete(Mid(key, 1, 2), Mid(key, 3, 20))
            STPRExDAO.Delete(Mid(key, 1, 2), Mid(key, 3, 20))

        End Sub

        ''' <summary>
        ''' Not supported
        ''' </summary>
        ''' <param name="code"></param>
        Public Overloads Overrides Sub Delete(code As String)

            ' Deleting by code alone throws; callers must pass a StockDTO so the related rows can
            ' be removed too.
            Throw New NotImplementedException()
        End Sub

#End Region

#Region " Create Browse Mapper "

        Protected Overrides Function CreateBrowseMapper() As IRowMapper(Of StockCodeBrowseDTO)

            Return New StockCodeBrowseMapper

        End Function

#End Region

#Region " CreateQueryBuilder "

        Protected Overrides Function CreateQueryBuilder() As MasterDataExtQueryBuilderBase

            ' Only the browse query builder is provided; the extended and exists builders throw.
            Throw New NotImplementedException()

        End Function

        Protected Overrides Function CreateBrowseQueryBuilder() As MasterDataQueryBuilderBase

            Return MyBase.CreateQueryBuilder(Of StockBrowseQueryBuilder)()

        End Function

        Protected Overrides Function CreateExistsQueryBuilder() As MasterDataExistsQueryBuilderBase

            Throw New NotImplementedException()

        End Function

#End Region

#Region " Create DBHelper "

        Protected Overrides Function CreateDBHelper() As MasterDBHelper(Of StockDTO)

            Return New StockMasterDBHelper()

        End Function

#End Region

    End Class


End Namespace
