Imports System.Threading.Tasks
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Lic.Api.Common.TaskManagement

Namespace Common.Service

    ''' <summary>
    ''' Refreshes the stored licence. It reads a DTO from a store, sends it with the caller's
    ''' parameters to the check-in service, and writes the returned activation XML to the licence
    ''' store.
    ''' </summary>
    Public Class CheckInExecutor(Of TDto, TParams)
        Implements ISingletonTaskExecutor(Of TParams)

        Private ReadOnly _dtoStore As IGetStore(Of TDto)
        Private ReadOnly _licStore As ILicenceStore
        ''' <summary>
        ''' Takes params and DTO as one Tuple, in that order.
        ''' </summary>
        Private ReadOnly _checkIn As ICheckIn(Of Tuple(Of TParams, TDto))

        Public Sub New(ByVal dtoStore As IGetStore(Of TDto),
                       ByVal licStore As ILicenceStore,
                       ByVal checkIn As ICheckIn(Of Tuple(Of TParams, TDto)))

            If (dtoStore Is Nothing) Then Throw New ArgumentNullException(NameOf(dtoStore))
            If (licStore Is Nothing) Then Throw New ArgumentNullException(NameOf(licStore))
            If (checkIn Is Nothing) Then Throw New ArgumentNullException(NameOf(checkIn))

            _dtoStore = dtoStore
            _licStore = licStore
            _checkIn = checkIn

        End Sub

        Public Sub Execute(ByVal params As TParams) Implements ISingletonTaskExecutor(Of TParams).Execute

            Dim dto As TDto = _dtoStore.GetItem
            Dim result = _checkIn.CheckIn(New Tuple(Of TParams, TDto)(params, dto))

            ' Any non-blank ErrorMessage aborts before writing, so the existing licence stays as
            ' it is. A whitespace-only message counts as success.
            If Not (String.IsNullOrWhiteSpace(result.ErrorMessage)) Then _
                Throw New Exception("Error refreshing licence: " & result.ErrorMessage)

            _licStore.WriteXml(result.ActivationXml)

        End Sub

        ''' <summary>
        ''' Async version with the same order and the same error rule; each step is awaited before
        ''' the next starts.
        ''' </summary>
        Public Async Function ExecuteAsync(ByVal params As TParams) As System.Threading.Tasks.Task _
            Implements ISingletonTaskExecutor(Of TParams).ExecuteAsync

            Dim dto As TDto = Await _dtoStore.GetItemAsync
            Dim result = Await _checkIn.CheckInAsync(New Tuple(Of TParams, TDto)(params, dto))

            If Not (String.IsNullOrWhiteSpace(result.ErrorMessage)) Then _
                Throw New Exception("Error refreshing licence: " & result.ErrorMessage)

            Await _licStore.WriteXmlAsync(result.ActivationXml)

        End Function

    End Class

End Namespace
