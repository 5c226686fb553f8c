Imports Prilelia.API.Framework.Licence
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.Customer
Imports Prilelia.IxleVo.Finance.Types.Data

Namespace Global.Prilelia.IxleVo.Customer2

    ''' <summary>
    ''' Sales ledger customers: download by code, validate and save (per company when the batch
    ''' names several), through CustomerMasterValidationGroup and the customer DAO.
    ''' </summary>
    Public Class CustomerAPI
        Inherits MasterRecordAPI(Of CustomerDTO)
        Implements ICustomerAPI

        Protected Overrides ReadOnly Property AuditItemSaveEvent As String
            Get
                Return ""
            End Get
        End Property

        Public Function GetCustomers(keyList As List(Of String)) As List(Of CustomerDTO) Implements ICustomerAPI.GetCustomers
            Return GetData(keyList).ToList()
        End Function

        Protected Overrides Function LicenceServiceFactory() As LicenceService
            If IsExcelerator Then
                Return New CustomerExLicence()
            Else
                Return New CustomerLicence()
            End If
        End Function
    End Class

    ''' <summary>
    ''' The look-ups of the customer sheet: the finance look-ups and the sales price lists.
    ''' </summary>
    Public Class CustomerBrowseAPI
        Inherits FinanceBrowseAPI
        Implements ICustomerBrowseApi

        Public Property OPPriceListDAO As Finance.Common.Data.IPriceListDAO

        Public Function GetPriceLists() As List(Of PriceListDTO) Implements ICustomerBrowseApi.GetPriceLists
            Return OPPriceListDAO.GetData()
        End Function
    End Class

    ''' <summary>
    ''' The metadata of a customer (field lengths and mandatory fields from its DTO attributes).
    ''' </summary>
    Public Class MetaDataSource
        Inherits MetaDataSourceBase(Of CustomerDTO)
    End Class

    Public Class CustomerExLicence
        Inherits LicenceService

        Public Overrides ReadOnly Property ProductCode As String = "E1000CUSSTPR"
        Public Overrides ReadOnly Property EnterpriseProductCode As String = "E1000CUSENPR"
    End Class

    Public Class CustomerLicence
        Inherits LicenceService

        Public Overrides ReadOnly Property ProductCode As String = "CustomerAPI"
        Public Overrides ReadOnly Property EnterpriseProductCode As String = "CustomerAPI"
    End Class
End Namespace
