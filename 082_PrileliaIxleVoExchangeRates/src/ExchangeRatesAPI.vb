' Service layer for exchange rates. Rate-specific reads go straight to the injected
' ExchangeRatesDAO, while saving and validation come from the MasterRecordAPI base. SetGroupBase
' builds the context message and parameters that label validation messages for each rate, and it
' switches to a multi-company form when companies are listed. IsExcelerator chooses between two
' licence classes, and MetaDataSource exposes metadata built from ExchangeRateBaseDTO.
Imports Prilelia.API.Framework.Licence
Imports Prilelia.API.Types.MetaData
Imports Prilelia.API.Types.Validation
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Data.Master
Imports Prilelia.IxleVo.ExchangeRates.Data
Imports Prilelia.IxleVo.ExchangeRates.Validation
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.DTO.Base
Imports Prilelia.API.Framework
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Common.Types.Interfaces

Public Class ExchangeRatesAPI
    Inherits MasterRecordAPI(Of ExchangeRateDTO)
    Implements IExchangeRatesAPI

    Public Property ExchangeRatesDAO() As IExchangeRatesDAO

    Public Property CECurrencyDAO() As ICECurrencyDAO

    Public Property CERateDAO() As ICERateDAO

    Protected Overrides ReadOnly Property AuditItemSaveEvent() As String
        Get
            Return ""
        End Get
    End Property

    Protected Overrides Sub SetGroupBase(masterRecordDTO As MasterRecordDTO)
        ' A non-empty Companies list on the base DTO selects the multi-company context. A null or
        ' empty list uses the single-company one.
        If CType(masterRecordDTO.BaseDTO, ExchangeRateBaseDTO).Companies IsNot Nothing AndAlso CType(masterRecordDTO.BaseDTO, ExchangeRateBaseDTO).Companies.Count > 0 Then
            SetMultiCompanyContext(masterRecordDTO)
        Else
            Dim rateDTO As ExchangeRateDTO = CType(masterRecordDTO, ExchangeRateDTO)
            ' Parameters start as base, type, year and code. A spot date wins over a period: with
            ' both set, the message is Context3 with five parameters and the period is left out.
            ' With neither set, Context1 gets only the four.
            Dim parameters As List(Of String) = {rateDTO.Base, rateDTO.Type, rateDTO.Year, rateDTO.Code}.ToList
            If rateDTO.SpotDate IsNot Nothing Then
                parameters.Add(CStr(rateDTO.SpotDate.Value))
                ItemValidationList.GroupMessageID = "ExchangeRatesAPIError.Context3"
            ElseIf Not String.IsNullOrWhiteSpace(rateDTO.Period) Then
                parameters.Add(rateDTO.Period)
                ItemValidationList.GroupMessageID = "ExchangeRatesAPIError.Context2"
            Else
                ItemValidationList.GroupMessageID = "ExchangeRatesAPIError.Context1"
            End If
            ItemValidationList.GroupBaseParameters = parameters.ToArray
        End If
    End Sub

    Private Sub SetMultiCompanyContext(masterRecordDTO As MasterRecordDTO)
        Dim rateDTO As ExchangeRateDTO = CType(masterRecordDTO, ExchangeRateDTO)
        ' Makes the same choice as the single-company branch, with the base DTO's company as a
        ' fifth parameter, so a spot-dated rate gives six.
        Dim parameters As List(Of String) = {rateDTO.Base, rateDTO.Type, rateDTO.Year, rateDTO.Code, rateDTO.BaseDTO.Company}.ToList
        If rateDTO.SpotDate IsNot Nothing Then
            parameters.Add(CStr(rateDTO.SpotDate.Value))
            ItemValidationList.GroupMessageID = "ExchangeRatesAPIError.MultiCompanyContext3"
        ElseIf Not String.IsNullOrWhiteSpace(rateDTO.Period) Then
            parameters.Add(rateDTO.Period)
            ItemValidationList.GroupMessageID = "ExchangeRatesAPIError.MultiCompanyContext2"
        Else
            ItemValidationList.GroupMessageID = "ExchangeRatesAPIError.MultiCompanyContext1"
        End If
        ItemValidationList.GroupBaseParameters = parameters.ToArray
    End Sub
    '
    ' Licencing Code
    '
    Public ReadOnly Property FullVersionDescription() As String
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Licencing Code
    ''' </summary>
    Protected Overrides Function LicenceServiceFactory() As LicenceService
        ' IsExcelerator decides which pair of product codes the licence check uses.
        If IsExcelerator Then
            Return New ExchangeRatesExLicence()
        Else
            Return New ExchangeRatesLicence()
        End If
    End Function

    Public Function Download(exchangeRateDownloadRanges As ExchangeRateDownloadRanges) As List(Of ExchangeRateDTO) Implements IExchangeRatesAPI.Download
        ' The DAO results come back unchanged, and any period conversion happens in the DAO.
        Return ExchangeRatesDAO.Download(exchangeRateDownloadRanges)
    End Function

    Public Function GetCurrencyTypes() As List(Of CurrencyTypeDTO) Implements IExchangeRatesAPI.GetCurrencyTypes
        Return ExchangeRatesDAO.GetCurrencyTypes()
    End Function

    Public Function GetCurrencyCodes() As List(Of CurrencyCodeDTO) Implements IExchangeRatesAPI.GetCurrencyCodes
        Return ExchangeRatesDAO.GetCurrencyCodes()
    End Function

    Public Function GetCurrencyYears() As List(Of String) Implements IExchangeRatesAPI.GetCurrencyYears
        Return ExchangeRatesDAO.GetCurrencyYears
    End Function

    Public Function GetSystemKeys(keyList As List(Of String)) As Dictionary(Of String, String) Implements IExchangeRatesAPI.GetSystemKeys
        Dim settingsDict As New Dictionary(Of String, String)
        ' Each requested name maps to its configured string. A name listed twice makes
        ' Dictionary.Add throw ArgumentException.
        For Each settingName In keyList
            settingsDict.Add(settingName, SageConfig.GetString(settingName))
        Next
        Return settingsDict
    End Function

    Protected Overrides Function CloneFrom(mainBusinessDTO As MainBusinessDTO) As MainBusinessDTO
        ' Deep copy made by serializing to XML and reading it back, so the clone shares no object
        ' references with the original. The input must be an ExchangeRateBaseDTO or the cast
        ' fails.
        Return ObjectXMLWCFSerializer(Of ExchangeRateBaseDTO).FromString(ObjectXMLWCFSerializer(Of ExchangeRateBaseDTO).SaveToString(CType(mainBusinessDTO, ExchangeRateBaseDTO)))
    End Function

End Class

Public Class ExchangeRatesExLicence
    Inherits LicenceService

    Public Overrides ReadOnly Property ProductCode() As String
        Get
            Return "E1000EXRSTPR"
        End Get
    End Property

    Public Overrides ReadOnly Property EnterpriseProductCode() As String
        Get
            Return "E1000EXRENPR"
        End Get
    End Property

End Class

Public Class ExchangeRatesLicence
    Inherits LicenceService

    Public Overrides ReadOnly Property ProductCode() As String
        Get
            Return 611
        End Get
    End Property

    Public Overrides ReadOnly Property EnterpriseProductCode() As String
        Get
            Return "ExchangeRate"
        End Get
    End Property
End Class

Public Class MetaDataSource
    Implements IMetaDataSource

    Public Function GetMetaData() As MetaDataDefinition Implements IMetaDataSource.GetMetaData
        ' Metadata is built from the ExchangeRateBaseDTO type.
        Return API.Framework.MetaData.DTOUtils.GetDTOInformation(GetType(ExchangeRateBaseDTO))
    End Function
End Class
