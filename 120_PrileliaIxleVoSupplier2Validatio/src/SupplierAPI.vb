Imports Prilelia.API.Common.Validation
Imports Prilelia.API.Framework.Licence
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Types.Data.Master
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace Global.Prilelia.IxleVo.Supplier2

    ''' <summary>
    ''' Purchase ledger suppliers: download by code, validate and save (per company when the batch
    ''' names several), through SupplierMasterValidationGroup and the supplier DAO.
    ''' </summary>
    Public Class SupplierAPI
        Inherits MasterRecordAPI(Of SupplierDTO)
        Implements ISupplierAPI

        Protected Overrides ReadOnly Property AuditItemSaveEvent As String
            Get
                Return ""
            End Get
        End Property

        Public Function GetSuppliers(keyList As List(Of String)) As List(Of SupplierDTO) Implements ISupplierAPI.GetSuppliers
            Return GetData(keyList).ToList()
        End Function

        ''' <summary>
        ''' A downloaded supplier goes through the download group (its notes merged into one text).
        ''' </summary>
        Public Overrides Function ValidateDownloadedItem(dto As MasterRecordDTO, validationMode As Boolean) As Boolean
            Return DownloadItemValidationList Is Nothing OrElse DownloadItemValidationList.Validate(dto)
        End Function

        Protected Overrides Function LicenceServiceFactory() As LicenceService
            If IsExcelerator Then
                Return New SupplierExLicence()
            Else
                Return New SupplierLicence()
            End If
        End Function
    End Class

    ''' <summary>
    ''' The metadata of a supplier batch (field lengths and mandatory fields from its DTO attributes).
    ''' </summary>
    Public Class MetaDataSource
        Inherits MetaDataSourceBase(Of SupplierDTO)
    End Class

    Public Class SupplierExLicence
        Inherits LicenceService

        Public Overrides ReadOnly Property ProductCode As String = "E1000SUPSTPR"
        Public Overrides ReadOnly Property EnterpriseProductCode As String = "E1000SUPENPR"
    End Class

    Public Class SupplierLicence
        Inherits LicenceService

        Public Overrides ReadOnly Property ProductCode As String = "SupplierAPI"
        Public Overrides ReadOnly Property EnterpriseProductCode As String = "SupplierAPI"
    End Class
End Namespace
