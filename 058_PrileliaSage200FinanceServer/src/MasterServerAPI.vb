' Base server API for master records such as accounts, covering one-time registration, error
' message building, cleanup of Sage objects and locks, and retrieval by code. RegisterInstances
' registers only on its first call per instance but resets the CacheManager on every call. Cleanup
' disposes each item's Sage object and, when asked, its lock, and forces a garbage collection
' every 500 items counted since OnStartProcess. Subclasses supply their own registrations and how
' one code maps to a Sage persistent object.
Imports System.Runtime.Serialization
Imports Prilelia.Sage200.Finance.Server.Core
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Core
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.DTO.Base
Namespace Prilelia.Sage200.Finance.Server


    <DataContract()>
    Public MustInherit Class MasterServerAPI
        Inherits BusinessServerAPI

        ''' <summary>
        ''' Set after the first successful registration so later calls skip the base and subclass
        ''' registration.
        ''' </summary>
        Private _isInstancesRegistered As Boolean


        ''' <summary>
        ''' Progress counters kept for subclasses; the save loop reports ProcessedItemCount as the
        ''' changed count.
        ''' </summary>
        <IgnoreDataMember()>
        Protected ProcessedItemCount As Integer
        <IgnoreDataMember()>
        Protected TotalItemCount As Integer

        Protected MustOverride Sub InternalRegisterInstances()

        Public Overrides Sub RegisterInstances()
            If Not _isInstancesRegistered Then
                MyBase.RegisterInstances()
                InternalRegisterInstances()
                _isInstancesRegistered = True
            End If
            ' Runs on every call, even after registration is done, so each request starts with a
            ' cleared cache.
            InstancesManager.Resolve(Of CacheManager)("CacheManager").Reset()
        End Sub

        ''' <summary>
        ''' Wraps the exception text as a "Generic" message tagged with the DTO's source id, grouped
        ''' under "MasterCodeProcessing" with the DTO code as group parameter, which matches the
        ''' grouping set before validation.
        ''' </summary>
        Protected Function ErrorMessageForSageException(ByVal ex As Exception, ByVal dto As MasterDTO) As ErrorMessageDTO
            Dim result As New ErrorMessageDTO
            result.MessageId = "Generic"
            result.Parameters = New String() {ex.Message}
            result.SourceId = dto.SourceID
            result.GroupBaseParameters = New String() {dto.Code}
            result.GroupMessageID = "MasterCodeProcessing"
            Return result
        End Function

        ''' <summary>
        ''' Resets InstancesManager first, then cleans each item in the batch.
        ''' </summary>
        Protected Overridable Sub CleanUp(ByVal baseDTO As MasterBaseDTO, ByVal disposeLock As Boolean)
            InstancesManager.Reset()
            For Each dto As MasterDTO In baseDTO.Items
                CleanSingleItem(dto, disposeLock)
            Next
        End Sub

        ''' <summary>
        ''' Counts items cleaned since the last OnStartProcess; it drives the periodic garbage
        ''' collection.
        ''' </summary>
        Private _gcCounter As Integer = 0

        Protected Sub OnStartProcess()
            _gcCounter = 0
        End Sub

        ''' <summary>
        ''' Disposes and clears the Sage object, and the active lock only when disposeLock is True,
        ''' then raises the dispose event. An exception in any of these steps is caught and not
        ''' rethrown.
        ''' </summary>
        Protected Overridable Sub CleanSingleItem(ByVal dto As MasterDTO, ByVal disposeLock As Boolean)
            Try
                If dto.SageObject IsNot Nothing Then
                    CType(dto.SageObject, IDisposable).Dispose()
                    dto.SageObject = Nothing
                End If
                If disposeLock AndAlso dto.SageActiveLock IsNot Nothing Then
                    CType(dto.SageActiveLock, IDisposable).Dispose()
                    dto.SageActiveLock = Nothing
                End If
                RaiseDispose(Prilelia.Sage200.Server.Types.Interfaces.CleanupType.BatchItem, dto)
            Catch ex As Exception
            Finally
                ' Counted in Finally so items whose cleanup threw still move the garbage
                ' collection schedule forward; after OnStartProcess the 500th, 1000th and later
                ' cleanups call InvokeGC.
                _gcCounter += 1

                If _gcCounter Mod 500 = 0 Then
                    InvokeGC()
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Registers and resets, checks enquiry access, then loads each code in order. The first
        ''' code with no data throws, so no partial list is ever returned.
        ''' </summary>
        Public Overridable Function GetItems(ByVal codes As List(Of String)) As List(Of Sage.ObjectStore.PersistentObject)
            RegisterInstancesAndReset()
            If Not CanEnquiry() Then Throw New Exception("Access denied. Cannot view data.")
            Dim collection As New List(Of Sage.ObjectStore.PersistentObject)
            For Each code As String In codes
                Dim data = GetData(code)
                If data Is Nothing Then Throw New Exception(String.Format("Invalid item {0}", code))
                collection.Add(data)
            Next
            Return collection
        End Function

        Protected MustOverride Function GetData(ByVal code As String) As Sage.ObjectStore.PersistentObject

    End Class
End Namespace
