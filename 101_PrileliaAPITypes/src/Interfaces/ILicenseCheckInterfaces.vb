Namespace Interfaces
''' <summary>
''' WarningMessageDTO is listed as a known type so it can be sent where a base DTO type is declared.
''' </summary>
<ServiceModel.ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
<ServiceModel.ServiceKnownType(GetType(DTO.Base.WarningMessageDTO))>
Public Interface IBusinessAPI

    <ServiceModel.OperationContract()>
    <DTO.Base.Attributes.CompanyPermissionRequired()>
    Function Save(batchDTO As DTO.Base.MainBusinessDTO) As DTO.Base.MainBusinessDTO

    <ServiceModel.OperationContract()>
    <DTO.Base.Attributes.CompanyPermissionRequired()>
    Function Validate(batchDTO As DTO.Base.MainBusinessDTO) As Generic.IList(Of DTO.Base.ErrorMessageDTO)


    ''' <summary>
    ''' Unlike Validate, which returns only the error list, this returns the whole DTO.
    ''' </summary>
    <ServiceModel.OperationContract()>
    <DTO.Base.Attributes.CompanyPermissionRequired()>
    Function ValidateServer(batchDTO As DTO.Base.MainBusinessDTO) As DTO.Base.MainBusinessDTO

    ''' <summary>
    ''' This property has no OperationContract, so it is not part of the service contract and is
    ''' only reachable in process.
    ''' </summary>
    ReadOnly Property LicenceService() As Licence.ILicenceService

End Interface

''' <summary>
''' An interface used by the service proxy to qualify that the businessApi delivers licence information through a service.
''' </summary>
''' <remarks>The licence is sent as part of the web service returned from WCF</remarks>
Public Interface ILicencingAPI

    ''' <summary>
    ''' Use this event to subscribe to licence checks which lead you to elevate a demo person to full set up.
    ''' </summary>
    Event LicenceChecked(businessAPI As IBusinessAPI, licenceDataDTO As Licence.LicenceDataDTO)

    ''' <summary>
    ''' Also declared on IAPILicence as CheckLicense, with a different spelling.
    ''' </summary>
    Function CheckLicence() As Boolean

    ''' <summary>
    ''' This is used to store a method that can be called by the Sage Excelerator app to process something when a demo user is detected.
    ''' It can be used for something simple like a message box, or put the software in read-only mode.
    ''' </summary>
    Property DemoLicenceExceeded() As Action

    ''' <summary>
    ''' This property is declared on IAPILicence as well.
    ''' </summary>
    Property IsExcelerator() As Boolean

End Interface

Public Interface ISageApplication

    Function Connect() As Boolean

    Function SetActiveCompany(companyName As String) As Boolean

    Function Disconnect() As Boolean

    Function GetActiveCompanyName() As String

    ReadOnly Property ActiveUserName() As String

    ReadOnly Property ActiveUserNumber() As Integer

    ReadOnly Property SageBuildVersion() As Integer

    ReadOnly Property SageVersion() As Integer

    Function GetAvailableCompanies() As List(Of Models.CompanyDetailDTO)

End Interface

Public Interface IAPILicence
    Function CheckLicense() As Boolean

    ReadOnly Property IsDemoLicence() As Boolean
    Property IsExcelerator() As Boolean
End Interface
End Namespace
