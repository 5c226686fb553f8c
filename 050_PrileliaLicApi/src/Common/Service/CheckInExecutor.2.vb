Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Lic.Api.Common.TaskManagement

Namespace Common.Service
	''' <summary>
	''' Executes an atomic unit of work between the licence storage and a licence
	''' service which refreshes the data by signing up with the WCF service periodically
	''' and storing the returned value.
	''' </summary>
	Public Class CheckInExecutor(Of TDto)
		Implements ISingletonTaskExecutor

		''' <summary>Constructor</summary>
		''' <param name="dtoStore">The store of dto settings</param>
		''' <param name="licStore">The licence store including the credentials from the last time the licence was activated</param>
		''' <param name="checkIn">Refreshes the licence against the cloud service</param>
		Public Sub New(dtoStore As IGetStore(Of TDto), licStore As ILicenceStore, checkIn As ICheckIn(Of TDto))
			If dtoStore Is Nothing Then Throw New ArgumentNullException(NameOf(dtoStore))
			If licStore Is Nothing Then Throw New ArgumentNullException(NameOf(licStore))
			If checkIn Is Nothing Then Throw New ArgumentNullException(NameOf(checkIn))
			_dtoStore = dtoStore
			_licStore = licStore
			_checkIn = checkIn
		End Sub

		Private ReadOnly _dtoStore As IGetStore(Of TDto)
		Private ReadOnly _licStore As ILicenceStore
		Private ReadOnly _checkIn As ICheckIn(Of TDto)

		''' <summary>Updates the licence file with fresh data from the webservice</summary>
		Public Sub Execute() Implements ISingletonTaskExecutor.Execute
			' Settings are read from the store on every run, so a changed dto is used at the next
			' check-in.
			Dim dto = _dtoStore.GetItem()
			Dim activation = _checkIn.CheckIn(dto)
			' A non-blank error message aborts the run before the write, so the licence file keeps
			' its previous activation. An empty or whitespace-only message counts as success.
			If String.IsNullOrWhiteSpace(activation.ErrorMessage) = False Then Throw New Exception("Error refreshing licence: " & activation.ErrorMessage)
			_licStore.WriteXml(activation.ActivationXml)
		End Sub

		''' <summary>Executes the task asynchronously</summary>
		Public Async Function ExecuteAsync() As Task Implements ISingletonTaskExecutor.ExecuteAsync
			' Same steps and error rule as Execute; the exception surfaces on the returned task
			' rather than at the call.
			Dim dto = Await _dtoStore.GetItemAsync()
			Dim activation = Await _checkIn.CheckInAsync(dto)
			If String.IsNullOrWhiteSpace(activation.ErrorMessage) = False Then Throw New Exception("Error refreshing licence: " & activation.ErrorMessage)
			Await _licStore.WriteXmlAsync(activation.ActivationXml)
		End Function

	End Class
End Namespace
