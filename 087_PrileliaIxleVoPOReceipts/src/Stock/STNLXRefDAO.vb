Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types

Namespace Stock
    ''' <summary>
    ''' Nominal ledger account codes for one stock NL category, one code per posting type. Every
    ''' field starts as an empty string, so an account that is not set reads as blank rather than
    ''' Nothing.
    ''' </summary>
    Public Class STNLXRefDTO

#Region " Variables "

        ''' <summary>
        ''' Each field holds one nominal ledger account code. The constructor fills every one, so
        ''' the getters return blank rather than Nothing unless a caller assigns Nothing through a
        ''' setter.
        ''' </summary>
        Private _nlCategory As String
        Private _stockBalance As String
        Private _stockProdReceipts As String
        Private _stockGoodsRvd As String
        Private _stockTransfers As String
        Private _stockProdIssues As String
        Private _stockWriteOffs As String
        Private _popBadGoods As String
        Private _stockDespatched As String
        Private _wopFinishedGoods As String
        Private _stockReturns As String
        Private _wopDekits As String
        Private _sopReturns As String
        Private _popReceipts As String
        Private _stockAdjustments As String

        Private m_sWOPFinishedMaterial As String
        Private m_sWOPFinishedLabour As String
        Private m_sWOPFinishedOverhead As String
        Private m_sWOPWriteOffs As String
        Private _popppv As String
        Private _poppev As String
        Private _poppqv As String
        Private _wopIssues As String

#End Region


        ''' <summary>
        ''' The setters below do not check their input. Only this constructor guarantees the blank
        ''' starting values, so code that builds a DTO by hand must still go through New.
        ''' </summary>
        Public Sub New()
            _nlCategory = ""
            _stockBalance = ""
            _stockProdReceipts = ""
            _stockGoodsRvd = ""
            _stockTransfers = ""
            _stockProdIssues = ""
            _stockWriteOffs = ""
            _popBadGoods = ""
            _stockDespatched = ""
            _wopFinishedGoods = ""
            _stockReturns = ""
            _wopDekits = ""
            _sopReturns = ""
            _popReceipts = ""
            _stockAdjustments = ""

            m_sWOPFinishedMaterial = ""
            m_sWOPFinishedLabour = ""
            m_sWOPFinishedOverhead = ""
            m_sWOPWriteOffs = ""
            _popppv = ""
            _poppev = ""
            _poppqv = ""
            _wopIssues = ""
        End Sub

#Region " Properties "

        ''' <summary>
        ''' BuildDTO fills this from the wo_issues_acc column of stnlrefm.
        ''' </summary>
        Public Property WOPIssues() As String
            Get
                Return _wopIssues
            End Get
            Set(ByVal value As String)
                _wopIssues = value
            End Set
        End Property

        ''' <summary>
        ''' This is one of the three variance accounts. BuildDTO fills it only from the stnlrfxm row
        ''' (po_pqv_acc), so it stays blank whenever that row is not read.
        ''' </summary>
        Public Property POPPQV() As String
            Get
                Return _poppqv
            End Get
            Set(ByVal value As String)
                _poppqv = value
            End Set
        End Property

        ''' <summary>
        ''' BuildDTO fills this from po_pev_acc in stnlrfxm. It has the same blank-when-absent rule
        ''' as POPPQV.
        ''' </summary>
        Public Property POPPEV() As String
            Get
                Return _poppev
            End Get
            Set(ByVal value As String)
                _poppev = value
            End Set
        End Property

        ''' <summary>
        ''' BuildDTO fills this from po_ppv_acc in stnlrfxm. It has the same blank-when-absent rule
        ''' as POPPQV.
        ''' </summary>
        Public Property POPPPV() As String
            Get
                Return _popppv
            End Get
            Set(ByVal value As String)
                _popppv = value
            End Set
        End Property

        ''' <summary>
        ''' BuildDTO fills this from the po_recp_acc column.
        ''' </summary>
        Public Property POPReceipts() As String
            Get
                Return _popReceipts
            End Get
            Set(ByVal value As String)
                _popReceipts = value
            End Set
        End Property

        ''' <summary>
        ''' Despite the POP prefix, BuildDTO fills this from the st_badgoods_acc column of stnlrefm.
        ''' </summary>
        Public Property POPBadGoods() As String
            Get
                Return _popBadGoods
            End Get
            Set(ByVal value As String)
                _popBadGoods = value
            End Set
        End Property


        ''' <summary>
        ''' BuildDTO fills this from st_issues_acc.
        ''' </summary>
        Public Property StockProdIssues() As String
            Get
                Return _stockProdIssues
            End Get
            Set(ByVal value As String)
                _stockProdIssues = value
            End Set
        End Property

        Public Property StockTransfers() As String
            Get
                Return _stockTransfers
            End Get
            Set(ByVal value As String)
                _stockTransfers = value
            End Set
        End Property

        ''' <summary>
        ''' BuildDTO fills this from st_prod_acc.
        ''' </summary>
        Public Property StockProdReceipts() As String
            Get
                Return _stockProdReceipts
            End Get
            Set(ByVal value As String)
                _stockProdReceipts = value
            End Set
        End Property

        ''' <summary>
        ''' This is the key that GetStnlxRefDTO looks up and caches by. BuildDTO copies it from
        ''' nl_category without a null guard.
        ''' </summary>
        Public Property NLCategory() As String
            Get
                Return _nlCategory
            End Get
            Set(ByVal value As String)
                _nlCategory = value
            End Set
        End Property

        Public Property StockBalance() As String
            Get
                Return _stockBalance
            End Get
            Set(ByVal value As String)
                _stockBalance = value
            End Set
        End Property

        ''' <summary>
        ''' BuildDTO fills this from st_goods_acc.
        ''' </summary>
        Public Property StockGoodsRvd() As String
            Get
                Return _stockGoodsRvd
            End Get
            Set(ByVal value As String)
                _stockGoodsRvd = value
            End Set
        End Property

        Public Property StockWriteOffs() As String
            Get
                Return _stockWriteOffs
            End Get
            Set(ByVal value As String)
                _stockWriteOffs = value
            End Set
        End Property

        Public Property StockDespatched() As String
            Get
                Return _stockDespatched
            End Get
            Set(ByVal value As String)
                _stockDespatched = value
            End Set
        End Property

        ''' <summary>
        ''' BuildDTO fills this from st_fin_acc, not from a WOP-named column.
        ''' </summary>
        Public Property WOPFinishedGoods() As String
            Get
                Return _wopFinishedGoods
            End Get
            Set(ByVal value As String)
                _wopFinishedGoods = value
            End Set
        End Property

        Public Property StockReturns() As String
            Get
                Return _stockReturns
            End Get
            Set(ByVal value As String)
                _stockReturns = value
            End Set
        End Property

        ''' <summary>
        ''' BuildDTO fills this from dekit_acc.
        ''' </summary>
        Public Property WOPDekits() As String
            Get
                Return _wopDekits
            End Get
            Set(ByVal value As String)
                _wopDekits = value
            End Set
        End Property

        ''' <summary>
        ''' BuildDTO fills this from op_returns_acc.
        ''' </summary>
        Public Property SOPReturns() As String
            Get
                Return _sopReturns
            End Get
            Set(ByVal value As String)
                _sopReturns = value
            End Set
        End Property

        Public Property StockAdjustments() As String
            Get
                Return _stockAdjustments
            End Get
            Set(ByVal value As String)
                _stockAdjustments = value
            End Set
        End Property

#End Region

    End Class


    ''' <summary>
    ''' Reads the nominal ledger cross-reference for one category. The main stnlrefm row is read
    ''' first, then, when enabled, the stnlrfxm row is read, and both are passed to BuildDTO to
    ''' produce a single DTO.
    ''' </summary>
    Public Class STNLXRefDAO
        Inherits SageBaseDAO
        Implements ISTNLXRefDAO

        Public Sub New()
            MyBase.New(SageModules.Stock)
        End Sub

        ''' <summary>
        ''' Builds the DTO from the stnlrefm row and, when given, the stnlrfxm row. Values are
        ''' right-trimmed to drop stored padding. Without rowx, POPPEV, POPPPV and POPPQV stay
        ''' blank.
        ''' </summary>
        Private Function BuildDTO(row As DataRow, ByVal rowx As DataRow) As STNLXRefDTO

            ' Starting from a fresh DTO means any account not assigned below, such as the three
            ' variance accounts when rowx is Nothing, keeps its blank default.
            Dim stnlrefomDTO = New STNLXRefDTO

            ' nl_category is trimmed directly, so it must not be null here.
            stnlrefomDTO.NLCategory = row("nl_category").trimend

            ' Unlike nl_category, each account column goes through StrBlkIfNull before TrimEnd.
            ' Column names do not always match property names, so check the pairing here when
            ' adding a field. For example, a stored "4000    " becomes "4000".
            stnlrefomDTO.POPBadGoods = APIUtils.StrBlkIfNull(row("st_badgoods_acc")).TrimEnd

            stnlrefomDTO.POPReceipts = APIUtils.StrBlkIfNull(row("po_recp_acc")).TrimEnd

            stnlrefomDTO.SOPReturns = APIUtils.StrBlkIfNull(row("op_returns_acc")).TrimEnd

            stnlrefomDTO.StockAdjustments = APIUtils.StrBlkIfNull(row("st_adj_acc")).TrimEnd

            stnlrefomDTO.StockBalance = APIUtils.StrBlkIfNull(row("st_balance_acc")).TrimEnd

            stnlrefomDTO.StockDespatched = APIUtils.StrBlkIfNull(row("st_desp_acc")).TrimEnd

            stnlrefomDTO.StockGoodsRvd = APIUtils.StrBlkIfNull(row("st_goods_acc")).TrimEnd

            stnlrefomDTO.StockProdIssues = APIUtils.StrBlkIfNull(row("st_issues_acc")).TrimEnd


            stnlrefomDTO.StockProdReceipts = APIUtils.StrBlkIfNull(row("st_prod_acc")).TrimEnd

            stnlrefomDTO.StockReturns = APIUtils.StrBlkIfNull(row("st_returns_acc")).TrimEnd

            ' The dekit and finished-goods accounts come from the same stnlrefm row as the stock
            ' accounts.
            stnlrefomDTO.WOPDekits = APIUtils.StrBlkIfNull(row("dekit_acc")).TrimEnd

            stnlrefomDTO.WOPFinishedGoods = APIUtils.StrBlkIfNull(row("st_fin_acc")).TrimEnd

            stnlrefomDTO.WOPIssues = APIUtils.StrBlkIfNull(row("wo_issues_acc")).TrimEnd

            ' rowx is Nothing here when DA0403 is off or when stnlrfxm has no row for the
            ' category. In both cases the variance accounts are left untouched.
            If rowx IsNot Nothing Then
                With stnlrefomDTO
                    ' These three columns exist only on stnlrfxm, so they are read from rowx and
                    ' never from row.
                    .POPPEV = APIUtils.StrBlkIfNull(rowx("po_pev_acc")).TrimEnd
                    .POPPPV = APIUtils.StrBlkIfNull(rowx("po_ppv_acc")).TrimEnd
                    .POPPQV = APIUtils.StrBlkIfNull(rowx("po_pqv_acc")).TrimEnd
                End With
            End If

            ' The caller receives a new DTO on each build. Caching happens a level up, in
            ' GetStnlxRefDTO.
            Return stnlrefomDTO
        End Function


        ''' <summary>
        ''' Results are cached per category with no expiry. After the first read, changes to
        ''' stnlrefm or stnlrfxm for that category are not seen until the cache is cleared.
        ''' </summary>
        <Spring.Caching.CacheResult("NonExpiringCache", "'STNLXRefDTO.NLCategory=' + #nlCategory")> _
        Public Function GetStnlxRefDTO(ByRef nlCategory As String) As STNLXRefDTO Implements ISTNLXRefDAO.GetStnlxRefDTO

            ' Cache key example: for category "RAW" the key is "STNLXRefDTO.NLCategory=RAW", so
            ' each distinct category string, including differences in case or padding, gets its
            ' own entry. nlCategory is passed ByRef but is only read.
            Dim stnlrefmDTO As STNLXRefDTO
            Dim params(0) As IDataParameter
            ' The same parameter name, @NLCategory, is used in the SQL text below, so the two must
            ' stay in step.
            params(0) = CreateStringParameter("NLCategory", nlCategory)
            ' The category goes in as a parameter. Only the table name is built into the SQL text.
            Dim dataSet As DataSet = GetData("select * from " & FullTableName("stnlrefm") & " where nl_category = @NLCategory", params)
            ' Only this first query is counted. The stnlrfxm read adds nothing to DataAccessed.
            DataAccessed = DataAccessed + 1
            ' Only the first table of the returned DataSet is examined.
            Dim rows As DataRowCollection = dataSet.Tables(0).Rows
            Dim rowX As DataRow = Nothing
            ' If several rows share the category, only the first one is used.
            If rows.Count > 0 Then
                ' The variance accounts are read only when DA0403 is enabled; otherwise they stay
                ' blank.
                If MyBase.ProjectConfig.DA0403 Then
                    Dim paramsX(0) As IDataParameter
                    paramsX(0) = CreateStringParameter("NLCategory", nlCategory)
                    ' The extension table is filtered on the same nl_category value as the main
                    ' query, so the two rows describe one category.
                    Dim dataSetX As DataSet = GetData("select * from " & FullTableName("stnlrfxm") & " where nl_category = @NLCategory", params)
                    ' As with the main query, only the first result table is used.
                    Dim rowsX As DataRowCollection = dataSetX.Tables(0).Rows
                    ' A missing stnlrfxm row leaves the variance accounts blank and does not fail
                    ' the lookup.
                    If rowsX.Count > 0 Then
                        ' If several stnlrfxm rows match, only the first supplies the variance
                        ' accounts.
                        rowX = rowsX(0)
                    End If
                End If
                ' rows(0) is always present on this path, and rowX may be Nothing. BuildDTO
                ' handles both cases.
                stnlrefmDTO = BuildDTO(rows(0), rowX)
            Else
                ' An unknown category returns Nothing, so callers must check before use.
                stnlrefmDTO = Nothing
            End If

            ' The result is either a built DTO or Nothing. Because of the CacheResult attribute,
            ' later calls with the same category are answered from the cache instead of running
            ' the queries again.
            Return stnlrefmDTO
        End Function

    End Class
End Namespace
