' Serves lookup lists through IDistributionBrowseAPI and extends the finance browse base class
' with stock-side DAOs. Each DAO arrives through a settable property. Each Get method forwards to
' one DAO and returns its list unchanged, so any filtering or ordering belongs to the DAO. A few
' methods use DAOs inherited from the base class and pass them fixed code arguments.
Imports Prilelia.IxleVo.Common.Core
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Distribution.Types.DTO

<CompanyPermissionRequired()> _
Public Class DistributionBrowseAPI
    Inherits Finance.Common.FinanceBrowseAPI
    Implements Types.IDistributionBrowseAPI

#Region "Distribution Daos"
    ''' <summary>
    ''' Each field stays Nothing until its property is set. Calling the matching Get method before
    ''' the DAO is assigned raises a NullReferenceException.
    ''' </summary>
    Private _StkwhDAO As Types.ST.IStkwhDAO
    Private _OPPriceListDAO As Finance.Common.Data.IPriceListDAO
    Private _WarehouseAndProduct As Finance.Common.Data.IWarehouseProductDAO
    Private _STUnitDDAO As Types.ST.ISTUnitDDAO
    Private _StkpgDAO As Types.ST.IStkpgDAO
    Private _ReplenishCategoryDAO As Finance.Common.Data.ST.IReplenishCategoryDAO
    Private _StockBinDAO As Finance.Common.Data.ST.IStockBinDAO
    Private _VatTypeDAO As Finance.Common.Data.IVatTypeDAO
    Private _StockCodeBrowseDAO As IStockCodeBrowseDAO
    Private _STnlrefDAO As Data.ST.ISTnlrefDAO
    Private _OPCosmDAO As Data.Sales.IOPCosmDAO

#End Region

    ''' <summary>
    ''' Each property only stores or returns its field, with no validation, so any DAO instance can
    ''' be supplied after construction.
    ''' </summary>
    Public Property StkwhDAO() As Types.ST.IStkwhDAO
        Get
            Return _StkwhDAO
        End Get
        Set(ByVal value As Types.ST.IStkwhDAO)
            _StkwhDAO = value
        End Set
    End Property

    Public Property OPPriceListDAO() As Finance.Common.Data.IPriceListDAO
        Get
            Return _OPPriceListDAO
        End Get
        Set(ByVal value As Finance.Common.Data.IPriceListDAO)
            _OPPriceListDAO = value
        End Set
    End Property

    Public Property WarehouseAndProduct() As Finance.Common.Data.IWarehouseProductDAO
        Get
            Return _WarehouseAndProduct
        End Get
        Set(ByVal value As Finance.Common.Data.IWarehouseProductDAO)
            _WarehouseAndProduct = value
        End Set
    End Property

    Public Property STUnitDDAO() As Types.ST.ISTUnitDDAO
        Get
            Return _STUnitDDAO
        End Get
        Set(ByVal value As Types.ST.ISTUnitDDAO)
            _STUnitDDAO = value
        End Set
    End Property

    Public Property StkpgDAO() As Types.ST.IStkpgDAO
        Get
            Return _StkpgDAO
        End Get
        Set(ByVal value As Types.ST.IStkpgDAO)
            _StkpgDAO = value
        End Set
    End Property

    Public Property ReplenishCategoryDAO() As Finance.Common.Data.ST.IReplenishCategoryDAO
        Get
            Return _ReplenishCategoryDAO
        End Get
        Set(ByVal value As Finance.Common.Data.ST.IReplenishCategoryDAO)
            _ReplenishCategoryDAO = value
        End Set
    End Property

    Public Property StockBinDAO() As Finance.Common.Data.ST.IStockBinDAO
        Get
            Return _StockBinDAO
        End Get
        Set(ByVal value As Finance.Common.Data.ST.IStockBinDAO)
            _StockBinDAO = value
        End Set
    End Property

    Public Property VatTypeDAO() As Finance.Common.Data.IVatTypeDAO
        Get
            Return _VatTypeDAO
        End Get
        Set(ByVal value As Finance.Common.Data.IVatTypeDAO)
            _VatTypeDAO = value
        End Set
    End Property

    Public Property StockCodeBrowseDAO() As IStockCodeBrowseDAO
        Get
            Return _StockCodeBrowseDAO
        End Get
        Set(ByVal value As IStockCodeBrowseDAO)
            _StockCodeBrowseDAO = value
        End Set
    End Property

    Public Property STnlrefDAO() As Data.ST.ISTnlrefDAO
        Get
            Return _STnlrefDAO
        End Get
        Set(ByVal value As Data.ST.ISTnlrefDAO)
            _STnlrefDAO = value
        End Set
    End Property

    Public Property OPCosmDAO() As Data.Sales.IOPCosmDAO
        Get
            Return _OPCosmDAO
        End Get
        Set(ByVal value As Data.Sales.IOPCosmDAO)
            _OPCosmDAO = value
        End Set
    End Property

    ''' <summary>
    ''' Despite its name, this returns the full StkwhDAO list as StkwhDTO items.
    ''' </summary>
    Public Function GetAnalysisCodesF() As List(Of Types.DTO.StkwhDTO) Implements Types.IDistributionBrowseAPI.GetAnalysisCodesF
        Return Me.StkwhDAO.GetData()
    End Function

    Public Function GetPriceLists() As List(Of PriceListDTO) Implements Types.IDistributionBrowseAPI.GetPriceLists
        Return Me.OPPriceListDAO.GetData()
    End Function

    Public Function GetStockUnits() As List(Of Types.ST.STUnitDDTO) Implements Types.IDistributionBrowseAPI.GetStockUnits
        Return STUnitDDAO.GetData()
    End Function

    ''' <summary>
    ''' Uses the inherited CECenacodeDAO with the fixed code "019". GetVATTypes below passes "005"
    ''' to VatTypeDAO in the same way, and both return CECenacodeDTO lists.
    ''' </summary>
    Public Function GetPackages() As List(Of Finance.Types.CE.CECenacodeDTO) Implements Types.IDistributionBrowseAPI.GetPackages
        Return CECenacodeDAO.GetCodes("019")
    End Function

    Public Function GetProductGroups() As List(Of Types.DTO.StkpgDTO) Implements Types.IDistributionBrowseAPI.GetProductGroups
        ' The parameterless StkpgDAO.GetData selects every product group row, with no filter.
        Return StkpgDAO.GetData()
    End Function

    ''' <summary>
    ''' Replenishment categories and stock bins are read in full, with no argument.
    ''' </summary>
    Public Function GetReplenishCategories() As List(Of ReplenishCategoryDTO) Implements Types.IDistributionBrowseAPI.GetReplenishCategories
        Return Me.ReplenishCategoryDAO.GetData()
    End Function

    Public Function GetStockBins() As List(Of StockBinBrowseDTO) Implements Types.IDistributionBrowseAPI.GetStockBins
        Return Me.StockBinDAO.GetData()
    End Function

    Public Function GetVATTypes() As List(Of Finance.Types.CE.CECenacodeDTO) Implements Types.IDistributionBrowseAPI.GetVATTypes
        Return Me.VatTypeDAO.GetData("005")
    End Function

    ''' <summary>
    ''' The DAO returns an IList, which is converted to List(Of StockCodeBrowseDTO) on return.
    ''' StockCodeBrowseDAO builds a List, so the conversion succeeds, but a DAO returning any other
    ''' IList would fail at run time.
    ''' </summary>
    Public Function GetStockCodes() As List(Of Types.ST.StockCodeBrowseDTO) Implements Types.IDistributionBrowseAPI.GetStockCodes
        Return Me.StockCodeBrowseDAO.GetData()
    End Function

    ''' <summary>
    ''' Stock and sales nominal categories come from separate DAOs with different DTO types,
    ''' STnlrefDTO and OPCosmDTO.
    ''' </summary>
    Public Function GetStockGLCategories() As List(Of Types.ST.STnlrefDTO) Implements Types.IDistributionBrowseAPI.GetStockGLCategories
        Return Me.STnlrefDAO.GetData()
    End Function

    Public Function GetSalesGLCategories() As List(Of Types.OPCosmDTO) Implements Types.IDistributionBrowseAPI.GetSalesGLCategories
        Return Me.OPCosmDAO.GetData()
    End Function

    ''' <summary>
    ''' Uses the inherited PRExpRevDAO, passing "E" to GetAllData.
    ''' </summary>
    Public Function GetExpenseCodes() As List(Of Finance.Types.PR.PRExpRevDTO) Implements Types.IDistributionBrowseAPI.GetExpenseCodes
        Return Me.PRExpRevDAO.GetAllData("E")
    End Function

End Class
