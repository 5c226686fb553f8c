Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types.PriceList
Imports Prilelia.IxleVo.Finance.Types.Data

''' <summary>
''' Price list brower API
''' </summary>
Public Class PriceListBrowseAPI
	Inherits FinanceBrowseAPI
	Implements IPriceListBrowseAPI

	''' <summary>
	''' These DAOs are not created in this class. Each method needs its DAO assigned before it
	''' is called.
	''' </summary>
	Public Property PriceListDAO As IPriceListDAO
	Public Property OPServiceDAO As IOPServiceDAO
	Public Property POServiceDAO As IPOServiceDAO
	Public Property STUnitDAO As ISTUnitDAO
	Public Property StockDAO As IStockDAO

	''' <summary>
	''' Get sales order price list
	''' </summary>
	Function GetDataForSOPBrowse() As List(Of PriceListBrowseDTO) Implements IPriceListBrowseAPI.GetDataForSOPBrowse
		' Mode is set on the shared PriceListDAO before the query so that the browse returns
		' sales (OP) price lists. The mode stays set on the DAO after the call.
		PriceListDAO.Mode = EnumPriceListMode.OP
		Return PriceListDAO.GetDataForBrowse
	End Function

	''' <summary>
	''' Get sales order price list
	''' </summary>
	Function GetSOPData(priceList As String) As PriceListSOPDTO Implements IPriceListBrowseAPI.GetSOPData
		Return PriceListDAO.GetData(priceList)
	End Function

	''' <summary>
	''' Get purchase order price list
	''' </summary>
	Function GetPOPData(supplier As String, priceList As String) As PriceListPOPDTO Implements IPriceListBrowseAPI.GetPOPData
		Return PriceListDAO.GetData(supplier, priceList)
	End Function

	''' <summary>
	''' Works like GetDataForSOPBrowse, except the caller chooses the mode. That mode also stays
	''' set on PriceListDAO afterwards.
	''' </summary>
	Public Function GetDataForBrowse(moduleType As EnumPriceListMode) As List(Of PriceListBrowseDTO) Implements IPriceListBrowseAPI.GetDataForBrowse
		PriceListDAO.Mode = moduleType
		Return PriceListDAO.GetDataForBrowse()
	End Function

	''' <summary>
	''' Get all stock products
	''' </summary>
	Public Function GetProducts() As List(Of StockDTO) Implements IPriceListBrowseAPI.GetProducts
		Return StockDAO.GetAllData()
	End Function

	''' <summary>
	''' Get sales order services
	''' </summary>
	Public Function GetSalesOrderServices() As List(Of OPServiceDTO) Implements IPriceListBrowseAPI.GetSalesOrderServices
		Return OPServiceDAO.GetAllData()
	End Function

	''' <summary>
	''' Get purchase order services
	''' </summary>
	Public Function GetPurchaseOrderServices() As List(Of POServiceDTO) Implements IPriceListBrowseAPI.GetPurchaseOrderServices
		Return POServiceDAO.GetAllData()
	End Function

	''' <summary>
	''' Get stock units
	''' </summary>
	Public Function GetStockUnits() As List(Of STUnitDTO) Implements IPriceListBrowseAPI.GetStockUnits
		Return STUnitDAO.GetData()
	End Function
End Class
