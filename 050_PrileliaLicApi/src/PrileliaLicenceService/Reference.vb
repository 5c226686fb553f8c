' Defines the data contract and service contract for talking to the licence service over WCF, plus
' a client that forwards each call to its channel. ActivationResponse carries an activation XML
' string and an error message back from every register and check-in operation, and raises
' PropertyChanged when either field is given a new reference. IPrileliaLicenceService pairs each
' operation with a Task-returning twin that shares its Action, so both map to one service
' operation. PrileliaLicenceServiceClient takes its endpoint from configuration or from a binding
' and address. Each of its methods passes the arguments straight to MyBase.Channel and returns the
' result unchanged.
Namespace PrileliaLicenceService

  ''' <summary>
  ''' DataContractSerializer matches this type by the Name and Namespace given here, so both must
  ''' stay equal to the service's contract. SerializableAttribute also lets runtime formatters
  ''' serialize it, and the OptionalField and NonSerialized marks below apply to that path.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThroughAttribute(),
   System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),
   System.Runtime.Serialization.DataContractAttribute(Name:="ActivationResponse", [Namespace]:="http://schemas.datacontract.org/2004/07/PrileliaLicenceService.DataContracts"),
   System.SerializableAttribute()>
  Public Class ActivationResponse
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Holds elements that the serializer read but this class does not declare, so they can be
    ''' written back unchanged. NonSerialized leaves this field out when a runtime formatter
    ''' serializes the object, so after such a copy it is Nothing.
    ''' </summary>
    <System.NonSerializedAttribute()>
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

    ''' <summary>
    ''' OptionalField lets a formatter read data written without this field; the field is then left
    ''' Nothing instead of deserialization failing.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>
    Private ActivationXmlField As String

    ''' <summary>
    ''' Marked optional for the same reason as ActivationXmlField, so data without it deserializes
    ''' with Nothing here.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>
    Private ErrorMessageField As String

    ''' <summary>
    ''' The data contract serializer assigns this while reading and reads it back while writing,
    ''' which is how undeclared members survive a round trip.
    ''' </summary>
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
      Get
        Return Me.extensionDataField
      End Get
      Set(value As System.Runtime.Serialization.ExtensionDataObject)
        ' A plain assignment with no change notification, unlike the two data members below.
        Me.extensionDataField = value
      End Set
    End Property

    ''' <summary>
    ''' DataMember without arguments uses the property name as the element name and is not required,
    ''' so a response lacking ActivationXml leaves it Nothing rather than failing.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>
    Public Property ActivationXml() As String
      Get
        Return Me.ActivationXmlField
      End Get
      Set(value As String)
        ' Compares references, not text. Assigning the same string instance again raises nothing,
        ' and assigning Nothing when it is already Nothing raises nothing. An equal string built
        ' separately, for example by concatenation, is a different object and still raises
        ' PropertyChanged.
        If (Object.ReferenceEquals(Me.ActivationXmlField, value) <> True) Then
          Me.ActivationXmlField = value
          ' Raised after the field is stored, so a handler that reads ActivationXml sees the new
          ' value.
          Me.RaisePropertyChanged("ActivationXml")
        End If
      End Set
    End Property

    ''' <summary>
    ''' Serialized like ActivationXml: the element is named after the property, it is optional, and
    ''' it is Nothing when absent.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>
    Public Property ErrorMessage() As String
      Get
        Return Me.ErrorMessageField
      End Get
      Set(value As String)
        ' Uses the same reference test as ActivationXml, so only a different string object
        ' triggers the ErrorMessage notification.
        If (Object.ReferenceEquals(Me.ErrorMessageField, value) <> True) Then
          Me.ErrorMessageField = value
          Me.RaisePropertyChanged("ErrorMessage")
        End If
      End Set
    End Property

    ''' <summary>
    ''' Handlers receive the property name as a string; this class itself raises it only with
    ''' ActivationXml or ErrorMessage.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
      ' RaiseEvent does nothing when no handler is attached, so no null check is needed; the
      ' sender passed is this instance.
      RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
  End Class

  ''' <summary>
  ''' A client endpoint in the application configuration must name this ConfigurationName for the
  ''' configuration-based client constructors to find it.
  ''' </summary>
  <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
   System.ServiceModel.ServiceContractAttribute(ConfigurationName:="PrileliaLicenceService.IPrileliaLicenceService")>
  Public Interface IPrileliaLicenceService

    ''' <summary>
    ''' Each operation appears twice: as a blocking method and as a Task-returning one with the same
    ''' Action and ReplyAction. WCF treats the pair as one operation, so the service sees no
    ''' difference between them.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPrileliaLicenceService/Ping", ReplyAction:="http://tempuri.org/IPrileliaLicenceService/PingResponse")>
    Function Ping(ByVal input As String) As String

    ''' <summary>
    ''' Returns the reply as a Task(Of String) that completes when the PingResponse arrives.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPrileliaLicenceService/Ping", ReplyAction:="http://tempuri.org/IPrileliaLicenceService/PingResponse")>
    Function PingAsync(ByVal input As String) As System.Threading.Tasks.Task(Of String)

    ''' <summary>
    ''' Sends the registration DTO along with the auth code and auth provider strings;
    ''' IRegisterExtractor.CallService takes the same values together with a service instance.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPrileliaLicenceService/RegisterStandard", ReplyAction:="http://tempuri.org/IPrileliaLicenceService/RegisterStandardResponse")>
    Function RegisterStandard(ByVal registration As Prilelia.Licence.Online.Types.Standard.StandardRegistrationDto, ByVal authCode As String, ByVal authProvider As String) As ActivationResponse

    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPrileliaLicenceService/RegisterStandard", ReplyAction:="http://tempuri.org/IPrileliaLicenceService/RegisterStandardResponse")>
    Function RegisterStandardAsync(ByVal registration As Prilelia.Licence.Online.Types.Standard.StandardRegistrationDto, ByVal authCode As String, ByVal authProvider As String) As System.Threading.Tasks.Task(Of ActivationResponse)

    ''' <summary>
    ''' Check-in takes only the DTO, with no auth code, and returns the same ActivationResponse
    ''' shape as registration.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPrileliaLicenceService/CheckInStandard", ReplyAction:="http://tempuri.org/IPrileliaLicenceService/CheckInStandardResponse")>
    Function CheckInStandard(ByVal checkIn As Prilelia.Licence.Online.Types.Standard.StandardCheckInDto) As ActivationResponse

    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPrileliaLicenceService/CheckInStandard", ReplyAction:="http://tempuri.org/IPrileliaLicenceService/CheckInStandardResponse")>
    Function CheckInStandardAsync(ByVal checkIn As Prilelia.Licence.Online.Types.Standard.StandardCheckInDto) As System.Threading.Tasks.Task(Of ActivationResponse)

    ''' <summary>
    ''' A Sub with a ReplyAction and no IsOneWay setting is still request-reply. The caller waits
    ''' for the empty reply, and service faults still come back as exceptions.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPrileliaLicenceService/UnregisterStandard", ReplyAction:="http://tempuri.org/IPrileliaLicenceService/UnregisterStandardResponse")>
    Sub UnregisterStandard(ByVal computerId As String, ByVal companyId As Integer)

    ''' <summary>
    ''' The returned Task completes with no value once the reply arrives.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPrileliaLicenceService/UnregisterStandard", ReplyAction:="http://tempuri.org/IPrileliaLicenceService/UnregisterStandardResponse")>
    Function UnregisterStandardAsync(ByVal computerId As String, ByVal companyId As Integer) As System.Threading.Tasks.Task

    ''' <summary>
    ''' Registers by plain server id and name strings rather than by a DTO, under an Action separate
    ''' from RegisterTCServerNew.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPrileliaLicenceService/RegisterTCServer", ReplyAction:="http://tempuri.org/IPrileliaLicenceService/RegisterTCServerResponse")>
    Function RegisterTCServer(ByVal serverMachineId As String, ByVal serverName As String, ByVal authCode As String, ByVal authProvider As String) As ActivationResponse

    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPrileliaLicenceService/RegisterTCServer", ReplyAction:="http://tempuri.org/IPrileliaLicenceService/RegisterTCServerResponse")>
    Function RegisterTCServerAsync(ByVal serverMachineId As String, ByVal serverName As String, ByVal authCode As String, ByVal authProvider As String) As System.Threading.Tasks.Task(Of ActivationResponse)

    ''' <summary>
    ''' DTO-based registration for a TC server; it is a distinct operation with its own Action, and
    ''' both variants return ActivationResponse.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPrileliaLicenceService/RegisterTCServerNew", ReplyAction:="http://tempuri.org/IPrileliaLicenceService/RegisterTCServerNewResponse")>
    Function RegisterTCServerNew(ByVal request As Prilelia.Licence.Online.Types.TerminalCitrix.TCRegistrationDto, ByVal authCode As String, ByVal authProvider As String) As ActivationResponse

    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPrileliaLicenceService/RegisterTCServerNew", ReplyAction:="http://tempuri.org/IPrileliaLicenceService/RegisterTCServerNewResponse")>
    Function RegisterTCServerNewAsync(ByVal request As Prilelia.Licence.Online.Types.TerminalCitrix.TCRegistrationDto, ByVal authCode As String, ByVal authProvider As String) As System.Threading.Tasks.Task(Of ActivationResponse)

    ''' <summary>
    ''' Check-in for a TC client; it takes a TCCheckInDto and answers with ActivationResponse, like
    ''' the standard check-in.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPrileliaLicenceService/CheckInTCClient", ReplyAction:="http://tempuri.org/IPrileliaLicenceService/CheckInTCClientResponse")>
    Function CheckInTCClient(ByVal request As Prilelia.Licence.Online.Types.TerminalCitrix.TCCheckInDto) As ActivationResponse

    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPrileliaLicenceService/CheckInTCClient", ReplyAction:="http://tempuri.org/IPrileliaLicenceService/CheckInTCClientResponse")>
    Function CheckInTCClientAsync(ByVal request As Prilelia.Licence.Online.Types.TerminalCitrix.TCCheckInDto) As System.Threading.Tasks.Task(Of ActivationResponse)

    ''' <summary>
    ''' Enterprise server registration, following the same pattern as RegisterStandard: a DTO plus
    ''' authCode and authProvider.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPrileliaLicenceService/RegisterEnServer", ReplyAction:="http://tempuri.org/IPrileliaLicenceService/RegisterEnServerResponse")>
    Function RegisterEnServer(ByVal regDto As Prilelia.Licence.Online.Types.Enterprise.EnterpriseRegistrationDto, ByVal authCode As String, ByVal authProvider As String) As ActivationResponse

    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPrileliaLicenceService/RegisterEnServer", ReplyAction:="http://tempuri.org/IPrileliaLicenceService/RegisterEnServerResponse")>
    Function RegisterEnServerAsync(ByVal regDto As Prilelia.Licence.Online.Types.Enterprise.EnterpriseRegistrationDto, ByVal authCode As String, ByVal authProvider As String) As System.Threading.Tasks.Task(Of ActivationResponse)

    ''' <summary>
    ''' Enterprise server check-in takes the DTO only, like the other check-in operations.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPrileliaLicenceService/CheckInEnServer", ReplyAction:="http://tempuri.org/IPrileliaLicenceService/CheckInEnServerResponse")>
    Function CheckInEnServer(ByVal request As Prilelia.Licence.Online.Types.Enterprise.EnterpriseCheckInDto) As ActivationResponse

    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPrileliaLicenceService/CheckInEnServer", ReplyAction:="http://tempuri.org/IPrileliaLicenceService/CheckInEnServerResponse")>
    Function CheckInEnServerAsync(ByVal request As Prilelia.Licence.Online.Types.Enterprise.EnterpriseCheckInDto) As System.Threading.Tasks.Task(Of ActivationResponse)
  End Interface

  ''' <summary>
  ''' Each call goes through the ClientBase channel. After a communication failure the channel
  ''' becomes Faulted and later calls on the same instance throw, so a fresh client is needed
  ''' instead of reusing this one.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThroughAttribute(),
   System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>
  Public Class PrileliaLicenceServiceClient
    Inherits System.ServiceModel.ClientBase(Of IPrileliaLicenceService)
    Implements IPrileliaLicenceService

    ''' <summary>
    ''' Uses the single configured endpoint for the contract, and throws InvalidOperationException
    ''' when the configuration has none or more than one.
    ''' </summary>
    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Picks the endpoint by its name in configuration, which is needed when several endpoints
    ''' share the contract.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String)
      MyBase.New(endpointConfigurationName)
    End Sub

    ''' <summary>
    ''' Takes the binding and settings from the named endpoint but overrides its address with the
    ''' given URI string.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
      MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub

    ''' <summary>
    ''' Same as the string overload, except that the address is already built as an EndpointAddress.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
      MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub

    ''' <summary>
    ''' Needs no configuration entry at all, because the binding and the address both come from the
    ''' caller.
    ''' </summary>
    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
      MyBase.New(binding, remoteAddress)
    End Sub

    Public Function Ping(ByVal input As String) As String Implements IPrileliaLicenceService.Ping
      ' MyBase.Channel creates the channel on first access, and the first call opens it; every
      ' method here forwards its arguments and returns the channel's result unchanged.
      Return MyBase.Channel.Ping(input)
    End Function

    Public Function PingAsync(ByVal input As String) As System.Threading.Tasks.Task(Of String) Implements IPrileliaLicenceService.PingAsync
      ' Returns the channel's Task without awaiting it, so faults surface when the caller awaits,
      ' not here.
      Return MyBase.Channel.PingAsync(input)
    End Function

    Public Function RegisterStandard(ByVal registration As Prilelia.Licence.Online.Types.Standard.StandardRegistrationDto, ByVal authCode As String, ByVal authProvider As String) As ActivationResponse Implements IPrileliaLicenceService.RegisterStandard
      ' Passes authCode and authProvider through unchanged; nothing is checked locally before the
      ' call.
      Return MyBase.Channel.RegisterStandard(registration, authCode, authProvider)
    End Function

    Public Function RegisterStandardAsync(ByVal registration As Prilelia.Licence.Online.Types.Standard.StandardRegistrationDto, ByVal authCode As String, ByVal authProvider As String) As System.Threading.Tasks.Task(Of ActivationResponse) Implements IPrileliaLicenceService.RegisterStandardAsync
      Return MyBase.Channel.RegisterStandardAsync(registration, authCode, authProvider)
    End Function

    Public Function CheckInStandard(ByVal checkIn As Prilelia.Licence.Online.Types.Standard.StandardCheckInDto) As ActivationResponse Implements IPrileliaLicenceService.CheckInStandard
      ' Blocks the calling thread until the service replies or the binding's send timeout expires,
      ' which throws a TimeoutException.
      Return MyBase.Channel.CheckInStandard(checkIn)
    End Function

    Public Function CheckInStandardAsync(ByVal checkIn As Prilelia.Licence.Online.Types.Standard.StandardCheckInDto) As System.Threading.Tasks.Task(Of ActivationResponse) Implements IPrileliaLicenceService.CheckInStandardAsync
      Return MyBase.Channel.CheckInStandardAsync(checkIn)
    End Function

    Public Sub UnregisterStandard(ByVal computerId As String, ByVal companyId As Integer) Implements IPrileliaLicenceService.UnregisterStandard
      ' Blocks until the empty reply arrives; computerId and companyId go to the service exactly
      ' as given.
      MyBase.Channel.UnregisterStandard(computerId, companyId)
    End Sub

    Public Function UnregisterStandardAsync(ByVal computerId As String, ByVal companyId As Integer) As System.Threading.Tasks.Task Implements IPrileliaLicenceService.UnregisterStandardAsync
      ' The Task completes without a value, and errors are only seen by awaiting it.
      Return MyBase.Channel.UnregisterStandardAsync(computerId, companyId)
    End Function

    Public Function RegisterTCServer(ByVal serverMachineId As String, ByVal serverName As String, ByVal authCode As String, ByVal authProvider As String) As ActivationResponse Implements IPrileliaLicenceService.RegisterTCServer
      Return MyBase.Channel.RegisterTCServer(serverMachineId, serverName, authCode, authProvider)
    End Function

    Public Function RegisterTCServerAsync(ByVal serverMachineId As String, ByVal serverName As String, ByVal authCode As String, ByVal authProvider As String) As System.Threading.Tasks.Task(Of ActivationResponse) Implements IPrileliaLicenceService.RegisterTCServerAsync
      Return MyBase.Channel.RegisterTCServerAsync(serverMachineId, serverName, authCode, authProvider)
    End Function

    Public Function RegisterTCServerNew(ByVal request As Prilelia.Licence.Online.Types.TerminalCitrix.TCRegistrationDto, ByVal authCode As String, ByVal authProvider As String) As ActivationResponse Implements IPrileliaLicenceService.RegisterTCServerNew
      ' Forwards the DTO and auth values unchanged, as RegisterStandard does for its own DTO.
      Return MyBase.Channel.RegisterTCServerNew(request, authCode, authProvider)
    End Function

    Public Function RegisterTCServerNewAsync(ByVal request As Prilelia.Licence.Online.Types.TerminalCitrix.TCRegistrationDto, ByVal authCode As String, ByVal authProvider As String) As System.Threading.Tasks.Task(Of ActivationResponse) Implements IPrileliaLicenceService.RegisterTCServerNewAsync
      Return MyBase.Channel.RegisterTCServerNewAsync(request, authCode, authProvider)
    End Function

    Public Function CheckInTCClient(ByVal request As Prilelia.Licence.Online.Types.TerminalCitrix.TCCheckInDto) As ActivationResponse Implements IPrileliaLicenceService.CheckInTCClient
      Return MyBase.Channel.CheckInTCClient(request)
    End Function

    Public Function CheckInTCClientAsync(ByVal request As Prilelia.Licence.Online.Types.TerminalCitrix.TCCheckInDto) As System.Threading.Tasks.Task(Of ActivationResponse) Implements IPrileliaLicenceService.CheckInTCClientAsync
      ' The Task completes with the ActivationResponse, or faults if the call fails.
      Return MyBase.Channel.CheckInTCClientAsync(request)
    End Function

    Public Function RegisterEnServer(ByVal regDto As Prilelia.Licence.Online.Types.Enterprise.EnterpriseRegistrationDto, ByVal authCode As String, ByVal authProvider As String) As ActivationResponse Implements IPrileliaLicenceService.RegisterEnServer
      Return MyBase.Channel.RegisterEnServer(regDto, authCode, authProvider)
    End Function

    Public Function RegisterEnServerAsync(ByVal regDto As Prilelia.Licence.Online.Types.Enterprise.EnterpriseRegistrationDto, ByVal authCode As String, ByVal authProvider As String) As System.Threading.Tasks.Task(Of ActivationResponse) Implements IPrileliaLicenceService.RegisterEnServerAsync
      Return MyBase.Channel.RegisterEnServerAsync(regDto, authCode, authProvider)
    End Function

    Public Function CheckInEnServer(ByVal request As Prilelia.Licence.Online.Types.Enterprise.EnterpriseCheckInDto) As ActivationResponse Implements IPrileliaLicenceService.CheckInEnServer
      ' Enterprise check-in is forwarded like the others; its async twin below returns the same
      ' response through a Task.
      Return MyBase.Channel.CheckInEnServer(request)
    End Function

    Public Function CheckInEnServerAsync(ByVal request As Prilelia.Licence.Online.Types.Enterprise.EnterpriseCheckInDto) As System.Threading.Tasks.Task(Of ActivationResponse) Implements IPrileliaLicenceService.CheckInEnServerAsync
      Return MyBase.Channel.CheckInEnServerAsync(request)
    End Function
  End Class
End Namespace
