Imports Prilelia.Lic.Api.Common.TaskManagement

Namespace Common.Service
	''' <summary>
	''' A manager for two related services running either separately or together;
	''' <list type="bullet">
	''' <item>a service to call the PrileliaLicenceService</item>
	''' <item>a service to call the PrileliaLicenceService with an unregister request</item>
	''' </list>
	''' </summary>
	Public Class ServiceManager
		Implements IServiceManager

		''' <summary>Constructor</summary>
		''' <param name="checkIn">Periodically checks in with the Prilelia licence webservice to refresh and activate the licence</param>
		''' <param name="register">Registers this application instance against an recurring or special "free restart" licence</param>
		''' <param name="unregister">Unregisters this application instance from the licence which allows activation of another instance</param>
		''' <param name="licType">The licence type</param>
		Public Sub New(checkIn As ISingletonTask, register As IRegister, unregister As IUnregister, licType As NonEnterprise.LicType.LicenceType)
			' Every dependency is null-checked before any field is set, so the properties below
			' never return Nothing.
			If checkIn Is Nothing Then Throw New ArgumentNullException(NameOf(checkIn))
			If register Is Nothing Then Throw New ArgumentNullException(NameOf(register))
			If unregister Is Nothing Then Throw New ArgumentNullException(NameOf(unregister))
			_CheckIn = checkIn
			_Register = register
			_Unregister = unregister
			' The licence type is stored as given, with no validation.
			_LicenceType = licType
		End Sub
		''' <summary>
		''' These fields are assigned only in the constructor, so each property returns the same
		''' instance for the manager's lifetime.
		''' </summary>
		Private _CheckIn As ISingletonTask
		Private _Register As IRegister
		Private _Unregister As IUnregister
		Private _LicenceType As NonEnterprise.LicType.LicenceType

		''' <summary>Periodically checks in with the Prilelia licence webservice to refresh and activate the licence</summary>
		Public ReadOnly Property CheckIn As ISingletonTask Implements IServiceManager.CheckIn
			Get
				Return _CheckIn
			End Get
		End Property
		Public ReadOnly Property Register As IRegister Implements IServiceManager.Register
			Get
				Return _Register
			End Get
		End Property

		Public ReadOnly Property Unregister As IUnregister Implements IServiceManager.Unregister
			Get
				Return _Unregister
			End Get
		End Property

		Public ReadOnly Property LicenceType As NonEnterprise.LicType.LicenceType Implements IServiceManager.LicenceType
			Get
				Return _LicenceType
			End Get
		End Property

	End Class
End Namespace
