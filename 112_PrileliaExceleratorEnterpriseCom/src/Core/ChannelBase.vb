' Builds and caches one WCF client channel of contract T over BasicHttpBinding, with the address
' and message inspector supplied by subclasses. GetChannel creates the channel on first use and
' returns the same instance afterwards. ResetChannel closes or aborts both the channel and its
' factory and clears them, so the next GetChannel builds new ones. Before the channel is created,
' each contract operation receives the contract's service known types and a reference-preserving
' serializer behaviour.
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.ServiceModel.Dispatcher
Imports System.Configuration
Imports System.Xml

Namespace Core
	Public MustInherit Class ChannelBase(Of T)
		Implements IChannelProvider(Of T)

		''' <summary>
		''' This stays Nothing until the first GetChannel and again after ResetChannel, and
		''' GetChannel uses it as the "already created" test.
		''' </summary>
		Protected _channel As T
		Private _factory As ChannelFactory(Of T)

		Protected MustOverride ReadOnly Property EndpointAddress() As String
		Protected MustOverride ReadOnly Property MessageInspector() As IClientMessageInspector

		Private Function CreateNewChannel() As T
			' EndpointAddress comes from a subclass and may still be empty, and GetChannel wraps
			' this exception.
			If (String.IsNullOrWhiteSpace(EndpointAddress)) Then
				Throw New ApplicationException("Endpoint is not set.")
			End If

			Dim endpointAddr As New System.ServiceModel.EndpointAddress(EndpointAddress)
			Dim binding As New BasicHttpBinding
			' Size limits are raised to their maximum so large payloads are not rejected, while
			' MaxDepth stays at 32 nesting levels.
			binding.MaxBufferPoolSize = Integer.MaxValue
			binding.MaxBufferSize = Integer.MaxValue
			binding.MaxReceivedMessageSize = Integer.MaxValue
			binding.ReaderQuotas = New XmlDictionaryReaderQuotas() With {.MaxDepth = 32, .MaxStringContentLength = Integer.MaxValue, .MaxArrayLength = Integer.MaxValue, .MaxBytesPerRead = Integer.MaxValue, .MaxNameTableCharCount = Integer.MaxValue}

			Dim interval As TimeSpan

			' ServiceTimeOut is parsed as a TimeSpan, so "00:02:00" gives two minutes. A missing
			' or unparsable value falls back to five minutes, which is used for close, receive and
			' send alike.
			If Not TimeSpan.TryParse(ConfigurationManager.AppSettings("ServiceTimeOut"), interval) Then
				interval = New TimeSpan(0, 5, 0)
			End If

			binding.CloseTimeout = interval
			binding.ReceiveTimeout = interval
			binding.SendTimeout = interval

			Dim factoryChannel As New ChannelFactory(Of T)(binding, endpointAddr)
			' The inspector and serializer behaviours are attached before CreateChannel, so the
			' created channel uses them.
			factoryChannel.Endpoint.Behaviors.Add(MessageInspector)
			SetDataContractSerializerBehavior(factoryChannel.Endpoint.Contract)
			' The factory is kept beside the channel so that ResetChannel can close both.
			_factory = factoryChannel
			_channel = factoryChannel.CreateChannel()
			Return _channel

		End Function

		Public Sub ResetChannel()
			CloseOrAbort(TryCast(CObj(_channel), ICommunicationObject))
			CloseOrAbort(_factory)
			_channel = Nothing
			_factory = Nothing
		End Sub

		Private Shared Sub CloseOrAbort(obj As ICommunicationObject)
			If obj Is Nothing Then Return
			Try
				' Close on a faulted object throws, so a faulted one is aborted at once, and any
				' failure during Close also falls back to Abort.
				If obj.State = CommunicationState.Faulted Then
					obj.Abort()
				Else
					obj.Close()
				End If
			Catch
				obj.Abort()
			End Try
		End Sub

		''' <summary>
		''' Get a channel to the SI web service.
		''' </summary>
		Public Function GetChannel() As T Implements IChannelProvider(Of T).GetChannel
			Try
				If _channel Is Nothing Then CreateNewChannel()
				Return _channel
			Catch ex As Exception
				' Any creation failure, including the empty-endpoint check, surfaces as an
				' ExceleratorException that names the endpoint.
				Throw New Exceptions.ExceleratorException(String.Format("Error creating channel for endpoint:{0}", EndpointAddress), ex)
			End Try
		End Function

		Public Shared Sub SetDataContractSerializerBehavior(contractDescription As ContractDescription)
			' Use our own ReferencePreservingDataContractSerializerOperationBehavior to preserve references during serialization.
			' The contract's known types reach every operation, also those of an inherited interface.
			Dim knownTypes = contractDescription.ContractType.GetCustomAttributes(GetType(ServiceKnownTypeAttribute), True).Cast(Of ServiceKnownTypeAttribute)().Where(Function(a) a.Type IsNot Nothing)
			For Each operation As OperationDescription In contractDescription.Operations
				For Each known In knownTypes.Where(Function(a) Not operation.KnownTypes.Contains(a.Type))
					operation.KnownTypes.Add(known.Type)
				Next
				operation.Behaviors.Add(New ReferencePreservingDataContractSerializerOperationBehavior(operation))
			Next operation
		End Sub

	End Class

	''' <summary>
	''' Exists to give NScrutinizer something a bit simpler in the constructor for Unity.
	''' </summary>
	Public Class PrileliaChannelFactory(Of T)
		Inherits ChannelFactory(Of T)

		Public Sub New()
		End Sub
	End Class
End Namespace
