Imports Prilelia.Lic.Api.Common.Storage
Namespace Common.Service
	''' <summary>
	''' A class which extracts raw data from a store, converts it to a dto (representing an
	''' incoming registration code, and passes it to the licence webservice to initiate activation.
	''' </summary>
	Public Class RegistrationExecutor(Of TDto)
		Implements IRegister

		''' <summary>Constructor</summary>
		''' <param name="svc">A service which is able to activate a licence file from a Prilelia Licence webservice</param>
		''' <param name="licStore">Persists the cerficates, typically to an XML file</param>
		''' <param name="compIDRefresher">An action to refresh the app's company ID after the licence cache has been activated/refreshed</param>
		''' <param name="extractor">An extractor to extract the registrtion data which identifies the app licence</param>
		Public Sub New(
			svc As PrileliaLicenceService.IPrileliaLicenceService,
			licStore As ILicenceStore,
			compIDRefresher As ICompanyIdRefresher,
			extractor As IRegisterExtractor(Of TDto)
			)
			' All four dependencies must be non-null; the checks run before any field is assigned.
			If svc Is Nothing Then Throw New ArgumentNullException(NameOf(svc))
			If licStore Is Nothing Then Throw New ArgumentNullException(NameOf(licStore))
			If compIDRefresher Is Nothing Then Throw New ArgumentNullException(NameOf(compIDRefresher))
			If extractor Is Nothing Then Throw New ArgumentNullException(NameOf(extractor))
			_svc = svc
			_licStore = licStore
			_compIDRefresher = compIDRefresher
			_extractor = extractor
			_compIDRefresher = compIDRefresher
		End Sub
		Private ReadOnly _svc As PrileliaLicenceService.IPrileliaLicenceService
		Private ReadOnly _licStore As ILicenceStore
		Private ReadOnly _compIDRefresher As ICompanyIdRefresher
		Private ReadOnly _extractor As IRegisterExtractor(Of TDto)

		''' <summary>Registers the licence against the given data</summary>
		''' <param name="authCode">The authorisation code (licence key)</param>
		''' <param name="provider">The provider id</param>
		Public Sub Register(authCode As String, provider As String) Implements IRegister.Register
			' The steps run in a fixed order: extract the dto, call the service, write the
			' activation, then refresh the company ID. The refresh therefore runs only after the
			' new activation XML has been written.
			Dim dto = _extractor.GetDto()
			Dim activation = _extractor.CallService(dto, _svc, authCode, provider)
			' Any non-blank error message throws a general Exception before the write, leaving the
			' stored licence and company ID untouched. Whitespace-only text counts as success.
			If String.IsNullOrWhiteSpace(activation.ErrorMessage) = False Then Throw New Exception("Error registering: " & activation.ErrorMessage)
			_licStore.WriteXml(activation.ActivationXml)
			_compIDRefresher.Refresh()
		End Sub

		''' <summary>Registers the licence against the given data</summary>
		''' <param name="authCode">The authorisation code (licence key)</param>
		''' <param name="provider">The provider id</param>
		Public Async Function RegisterAsync(authCode As String, provider As String) As Task Implements IRegister.RegisterAsync
			' Async form of Register with the same order and error rule.
			Dim dto = Await _extractor.GetDtoAsync()
			Dim activation = Await _extractor.CallServiceAsync(dto, _svc, authCode, provider)
			If String.IsNullOrWhiteSpace(activation.ErrorMessage) = False Then Throw New Exception("Error registering: " & activation.ErrorMessage)
			Await _licStore.WriteXmlAsync(activation.ActivationXml)
			Await _compIDRefresher.RefreshAsync
		End Function

	End Class
End Namespace
