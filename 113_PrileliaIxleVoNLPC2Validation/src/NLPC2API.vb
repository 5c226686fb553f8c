Imports Prilelia.API.Framework.Licence
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types.Data.Master
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Global.Prilelia.IxleVo.NLPC2.AccountCode

    ''' <summary>
    ''' Nominal account codes: download by code, validate and save through
    ''' AccountMasterValidationGroup and the account code DAO.
    ''' </summary>
    Public Class AccountCodeAPI
        Inherits MasterRecordAPI(Of AccountCodeDTO)
        Implements IAccountCodeAPI

        Protected Overrides ReadOnly Property AuditItemSaveEvent As String
            Get
                Return ""
            End Get
        End Property

        Protected Overrides Function LicenceServiceFactory() As LicenceService
            Return NLPC2ExLicence.Create(IsExcelerator)
        End Function
    End Class

    ''' <summary>The finance look-ups and the account codes offered for download.</summary>
    Public Class AccountCodeBrowseAPI
        Inherits FinanceBrowseAPI
        Implements IAccountCodeBrowseAPI

        Public Property AccountCodeDAO As Finance.Common.Data.GL.IAccountCodeDAO

        Public Function GetDataForDownload() As List(Of AccountCodeDownloadDTO) Implements IAccountCodeBrowseAPI.GetDataForDownload
            Return AccountCodeDAO.GetBrowseData()
        End Function
    End Class

End Namespace

Namespace Global.Prilelia.IxleVo.NLPC2.CostCentre

    ''' <summary>
    ''' Cost centres: download by code, validate and save through CostCentreMasterValidationGroup
    ''' and the cost centre DAO.
    ''' </summary>
    Public Class CostCentreAPI
        Inherits MasterRecordAPI(Of CostCentreDTO)
        Implements ICostCentreAPI

        Protected Overrides ReadOnly Property AuditItemSaveEvent As String
            Get
                Return ""
            End Get
        End Property

        Protected Overrides Function LicenceServiceFactory() As LicenceService
            Return NLPC2ExLicence.Create(IsExcelerator)
        End Function
    End Class

    ''' <summary>The finance look-ups and the cost centres offered for download.</summary>
    Public Class CostCentreBrowseAPI
        Inherits FinanceBrowseAPI
        Implements ICostCentreBrowseAPI

        Public Property CostCentreDAO As Finance.Common.Data.GL.ICostCentreDAO

        Public Function GetDataForDownload() As List(Of CostCentreDownloadDTO) Implements ICostCentreBrowseAPI.GetDataForDownload
            Return CostCentreDAO.GetBrowseData()
        End Function
    End Class

    Public Class MetaDataSource
        Inherits MetaDataSourceBase(Of CostCentreDTO)
    End Class
End Namespace

Namespace Global.Prilelia.IxleVo.NLPC2.PostingCode

    ''' <summary>
    ''' Posting codes: download by code, validate and save through PostingCodeMasterValidationGroup
    ''' (a code is split into cost centre and account, or made from them) and the nominal code
    ''' DAO. The sub-headers the validation found missing (SubLevels) are saved after their code.
    ''' </summary>
    Public Class PostingCodeAPI
        Inherits MasterRecordAPI(Of PostingCodeDTO)
        Implements IPostingCodeAPI

        Public Sub New()
            AddHandler RecordSaved, AddressOf SaveSubLevels
        End Sub

        Protected Overrides ReadOnly Property AuditItemSaveEvent As String
            Get
                Return ""
            End Get
        End Property

        Private Sub SaveSubLevels(saved As MasterRecordDTO)
            Dim postingCode = DirectCast(saved, PostingCodeDTO)
            If postingCode.SubLevels Is Nothing Then Return
            ' A header that an earlier code of the same save has stored is not written again.
            For Each subLevel In postingCode.SubLevels
                If Not MasterRecordDAO.Exists(subLevel) Then MasterRecordDAO.Save(subLevel)
            Next
        End Sub

        Protected Overrides Function LicenceServiceFactory() As LicenceService
            Return NLPC2ExLicence.Create(IsExcelerator)
        End Function
    End Class

    ''' <summary>The finance look-ups and the posting codes offered for download.</summary>
    Public Class PostingCodeBrowseAPI
        Inherits FinanceBrowseAPI
        Implements IPostingCodeBrowseAPI

        Public Function GetDataForDownload() As List(Of PostingCodeDownloadDTO) Implements IPostingCodeBrowseAPI.GetDataForDownload
            Return GetNominalCodes()
        End Function
    End Class

End Namespace

Namespace Global.Prilelia.IxleVo.NLPC2

    ''' <summary>
    ''' The product codes of the account code, cost centre and posting code module.
    ''' </summary>
    Public Class NLPC2ExLicence
        Inherits LicenceService

        Public Overrides ReadOnly Property ProductCode As String = "E1000NLPSTPR"
        Public Overrides ReadOnly Property EnterpriseProductCode As String = "E1000NLPENPR"

        Public Shared Function Create(excelerator As Boolean) As LicenceService
            Return If(excelerator, New NLPC2ExLicence(), DirectCast(New NLPC2Licence(), LicenceService))
        End Function
    End Class

    Public Class NLPC2Licence
        Inherits LicenceService

        Public Overrides ReadOnly Property ProductCode As String = "NLPC2API"
        Public Overrides ReadOnly Property EnterpriseProductCode As String = "NLPC2API"
    End Class
End Namespace
