' Serves as the ObjectStore-hosted base for business server APIs. It publishes shared services
' into InstancesManager, relays progress text and supplies default module permissions.
' RegisterInstances must run before DAOs resolve the version provider or module access check,
' because SageSDAOBase looks both up by the same key names. Progress text goes to the ObjectStore
' progress record when the provider reports Sage online, and to the OnProgressMessage event
' otherwise. Subclasses override the Can* and NeedAccess members to change permissions.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Server.Types.Interfaces
Imports Prilelia.Sage200.Server.Core

Namespace Prilelia.Sage200.Server
    ''' <summary>
    ''' The base class for all BusinessServerApi which communicate with the objectstore
    ''' </summary>
    <DataContract()>
    Public MustInherit Class BusinessServerAPIBase
        Inherits Sage.ObjectStore.MetaDataObject
        Implements Sage.ObjectStore.IObjectWithAsyncResult
        Implements IProgressPublisher
        Implements Prilelia.Sage200.Server.Types.Interfaces.IModuleAccessCheck

        Protected Sub New()

        End Sub
        Public Delegate Sub OnProgressMessageEventHandler(message As String)
        ''' <summary>
        ''' Fires when DAO's need to report a progress message
        ''' </summary>
        Public Event OnProgressMessage As OnProgressMessageEventHandler
        Public Delegate Sub HideProgressMessageEventHandler()
        ''' <summary>
        ''' Fires when an operation is completed and the progress message should be hidden
        ''' </summary>
        Public Event HideProgressMessage As HideProgressMessageEventHandler
        ''' <summary>
        ''' Used to store the result of an asynchronous call
        ''' </summary>
        Public Property Result As Object Implements Sage.ObjectStore.IObjectWithAsyncResult.Result

        ''' <summary>
        ''' Serialized with the contract and also read by ProgressMessage, so it must be set before
        ''' any progress is published.
        ''' </summary>
        <DataMember()>
        Public Property SageVersionProvider As ISageVersionProvider

        ''' <summary>
        ''' Left out of serialization, so a deserialized instance has no check until
        ''' RegisterInstances supplies the all-allowed default.
        ''' </summary>
        <IgnoreDataMember()>
        Public Property AuthorisationCheck As IAuthorisationCheck

        ''' <summary>
        ''' Register the instance of the APIDAO class in the instanceManager
        ''' </summary>
        Public Overridable Sub RegisterInstances()

            InstancesManager.Register(Of ISageVersionProvider)("ISageVersionProvider", SageVersionProvider)
            ' Registers this instance, so DAOs that resolve IModuleAccessCheck get the Can*
            ' answers of the concrete subclass.
            InstancesManager.Register(Of IModuleAccessCheck)("IModuleAccessCheck", Me)

            ' The default is assigned before registering, so the IAuthorisationCheck entry is
            ' never Nothing.
            If Me.AuthorisationCheck Is Nothing Then
                Me.AuthorisationCheck = New Prilelia.Sage200.Server.Core.AllAllowedAuthorisationCheckForOnline()
            End If


            InstancesManager.Register(Of IAuthorisationCheck)("IAuthorisationCheck", AuthorisationCheck)
            ' Each call registers a fresh CacheManager under this key.
            InstancesManager.Register(Of ICacheManager)("CacheManager", New CacheManager)


        End Sub

        Public Sub ProgressMessage(ByVal progressValue As String) Implements IProgressPublisher.ProgressMessage
            ' When online, the text is written to the shared ObjectStore progress record;
            ' otherwise local listeners of OnProgressMessage display it.
            If SageVersionProvider.IsSageOnline Then
                CType(Sage.ObjectStore.ProgressData.Data, Sage.ObjectStore.PersistentSYSProgressData).Description = progressValue
            Else
                RaiseEvent OnProgressMessage(progressValue)
            End If
        End Sub

        Public Sub HideProgress() Implements IProgressPublisher.HideProgress
            ' Raised in both online and local modes, unlike ProgressMessage.
            RaiseEvent HideProgressMessage()
        End Sub


        Public Overridable Function CanAmend() As Boolean Implements IModuleAccessCheck.CanAmend
            Return True
        End Function

        Public Overridable Function CanDelete() As Boolean Implements IModuleAccessCheck.CanDelete
            Return True
        End Function

        Public Overridable Function CanAdd() As Boolean Implements IModuleAccessCheck.CanAdd
            Return True
        End Function

        ''' <summary>
        ''' Enquiry and browse default to denied, while amend, delete and add default to allowed;
        ''' subclasses override these per module.
        ''' </summary>
        Public Overridable Function CanEnquiry() As Boolean Implements IModuleAccessCheck.CanEnquiry
            Return False
        End Function

        Public Overridable Function CanBrowse() As Boolean Implements IModuleAccessCheck.CanBrowse
            Return False
        End Function

        ''' <summary>
        ''' Reset as defined in the Interfaces.IReset interface
        ''' </summary>
        Private Sub Reset() Implements IReset.Reset

        End Sub

        Public Overridable Function NeedAccess() As Boolean

            Return True

        End Function


    End Class
End Namespace
