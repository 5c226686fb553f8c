Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Server.Core
Imports Prilelia.Sage200.Server.Types.Interfaces
Imports System.Runtime.Serialization
Imports Sage.ObjectStore
Imports Sage.Common

Namespace Prilelia.Sage200.Server

    ''' <summary>
    ''' This class contains the API functions that can be called
    ''' from a VB6 client.  Our recommended way of interfacing between
    ''' a VB6 client and this server layer is to use the Very Big Proxy approach
    ''' </summary>
    ''' <remarks>
    ''' It doesn't have to be ABSTRACT, but I have just done this to reinforce the 
    '''   fact that I expect you to do your sub-classing and write the implementations
    ''' for each of the functions you need for each business object
    ''' </remarks>
    <DataContract()> _
    Public MustInherit Class BusinessServerAPI : Inherits BusinessServerAPIBase
        Implements IBusinessServerPluginAPI
        Implements IResettable

#Region "Events"

        ''' <summary>
        ''' Event handlers are not carried into serialized copies. A deserialized instance starts
        ''' with no subscribers.
        ''' </summary>
        <NonSerialized()>
        Public Shadows Event ValidationStart As Prilelia.Sage200.Server.Types.Interfaces.ValidationHandler Implements Prilelia.Sage200.Server.Types.Interfaces.IBusinessServerAPI.ValidationStart
        <NonSerialized()>
        Public Shadows Event ValidationEnd As Prilelia.Sage200.Server.Types.Interfaces.ValidationHandler Implements Prilelia.Sage200.Server.Types.Interfaces.IBusinessServerAPI.ValidationEnd
        <NonSerialized()>
        Public Shadows Event SaveStart As Prilelia.Sage200.Server.Types.Interfaces.SaveHandler Implements Prilelia.Sage200.Server.Types.Interfaces.IBusinessServerAPI.SaveStart
        <NonSerialized()>
        Public Shadows Event SaveEnd As Prilelia.Sage200.Server.Types.Interfaces.SaveHandler Implements Prilelia.Sage200.Server.Types.Interfaces.IBusinessServerAPI.SaveEnd
        <NonSerialized()>
        Public Shadows Event CleanupObjects As Prilelia.Sage200.Server.Types.Interfaces.DisposeHandler Implements Prilelia.Sage200.Server.Types.Interfaces.IBusinessServerAPI.CleanupObjects
        <NonSerialized()>
        Public Shadows Event DeleteStart As Prilelia.Sage200.Server.Types.Interfaces.DeleteHandler Implements Prilelia.Sage200.Server.Types.Interfaces.IBusinessServerAPI.DeleteStart
        <NonSerialized()>
        Public Shadows Event DeleteEnd As Prilelia.Sage200.Server.Types.Interfaces.DeleteHandler Implements Prilelia.Sage200.Server.Types.Interfaces.IBusinessServerAPI.DeleteEnd
        <NonSerialized()>
        Public Event GCCollect() Implements Prilelia.Sage200.Server.Types.Interfaces.IBusinessServerAPI.GCCollect
        <NonSerialized()>
        Public Shadows Event Download As Prilelia.Sage200.Server.Types.Interfaces.DownloadHandler Implements Prilelia.Sage200.Server.Types.Interfaces.IBusinessServerAPI.Download
#End Region

#Region "Attributes"

        ''' <summary>
        ''' Used to store the list of registered plugins in the pipeline
        ''' </summary>
        ''' <value>List of plugins</value>
        ''' <returns>List of plugins</returns>
        Private _Plugins As List(Of Prilelia.Sage200.Server.Types.Interfaces.IPluginServerAPI)
        <DataMember()> _
        Public Property Plugins() As List(Of Prilelia.Sage200.Server.Types.Interfaces.IPluginServerAPI) Implements Prilelia.Sage200.Server.Types.Interfaces.IBusinessServerAPI.Plugins
            Get
                Return _Plugins
            End Get
            Set(ByVal value As List(Of Prilelia.Sage200.Server.Types.Interfaces.IPluginServerAPI))
                _Plugins = value
            End Set
        End Property

        ''' <summary>
        ''' Used to store the ModuleName being loaded
        ''' </summary>
        ''' <value>Module Name</value>
        ''' <returns>Module Name</returns>
        Private _ModuleName As String
        <DataMember()> _
        Public Property ModuleName() As String Implements Prilelia.Sage200.Server.Types.Interfaces.IBusinessServerAPI.ModuleName
            Get
                Return _ModuleName
            End Get
            Set(ByVal value As String)
                _ModuleName = value
            End Set
        End Property

        ''' <summary>
        ''' Inicates is the module is running in a Excelerator
        ''' Installation
        ''' </summary>
        ''' <value>flag</value>
        ''' <returns>flag</returns>
        Private _IsExcelerator As Boolean
        <DataMember()> _
        Public Property IsExcelerator() As Boolean Implements Prilelia.Sage200.Server.Types.Interfaces.IBusinessServerAPI.IsExcelerator
            Get
                Return _IsExcelerator
            End Get
            Set(ByVal value As Boolean)
                _IsExcelerator = value
            End Set
        End Property

        Dim _dateTimeProvider As IDateTimeProvider
        ''' <summary>
        ''' Not serialized. A deserialized copy creates a fresh provider on first access.
        ''' </summary>
        <IgnoreDataMember()>
        Public ReadOnly Property DateTimeProvider As IDateTimeProvider Implements IBusinessServerAPI.DateTimeProvider
            Get
                ' The provider is created lazily on first access and reused after that. The same
                ' object is registered as "IDateTimeProvider".
                If _dateTimeProvider Is Nothing Then
                    _dateTimeProvider = New DateTimeProvider()
                End If

                Return _dateTimeProvider
            End Get
        End Property


        ''' <summary>
        ''' Flag for is Run method is called
        ''' </summary>
        ''' <value>flag</value>
        ''' <returns>flag</returns>

        Private _isRunCalled As Boolean = False

#End Region

        Private _instanceList As IEnumerable

        Public Overrides Sub RegisterInstances()
            ' The base registrations come first, so any entry below with the same name overrides
            ' the base one.
            MyBase.RegisterInstances()
            InstancesManager.Register(Of ISageVersionProvider)("ISageVersionProvider", SageVersionProvider)
            InstancesManager.Register(Of IModuleAccessCheck)("IModuleAccessCheck", Me)
            ' Because the registry is shared, the most recently registered instance is what later
            ' lookups of "ServerAPI" return.
            InstancesManager.Register(Of BusinessServerAPI)("ServerAPI", Me)
            InstancesManager.Register(Of IDateTimeProvider)("IDateTimeProvider", DateTimeProvider)
            ' The permissive default is used only when no check has been assigned beforehand.
            If AuthorisationCheck Is Nothing Then AuthorisationCheck = New AllAllowedAuthorisationCheckForOnline()
            InstancesManager.Register(Of IAuthorisationCheck)("IAuthorisationCheck", AuthorisationCheck)
            ' Every call registers a fresh CacheManager, which replaces any previous one.
            InstancesManager.Register(Of ICacheManager)("CacheManager", New CacheManager())

            'IMPORTANT: This call is once per service
            '           Should not invoked during the main body of a service call,
            '           but before any request is made... a ONE OF call
            If Plugins IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ModuleName) Then
                ' Plug-ins run at most once per instance, even if RegisterInstances is called
                ' again. If Plugins is Nothing or ModuleName is blank, the flag stays False, so a
                ' later call with both set will still run them.
                If Not _isRunCalled Then
                    For Each plugin As Prilelia.Sage200.Server.Types.Interfaces.IPluginServerAPI In Plugins
                        ' Plug-ins run after all registrations above, so Run sees every service
                        ' already registered. Only plug-ins that list the loaded module are run.
                        If plugin.ModuleNames.Contains(ModuleName) Then plugin.Run(Me)
                    Next
                    _isRunCalled = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Gets the collection of the Instances
        ''' </summary>
        Public Function GetInstances() As System.Collections.IEnumerable Implements Types.Interfaces.IResettable.GetInstances
            ' This caches the dictionary's live Values collection, not a copy. Entries registered
            ' later still show up through it.
            If _instanceList Is Nothing Then
                RegisterInstancesAndReset()
                _instanceList = SingleInstances.Instances.Values.AsEnumerable
            End If
            Return _instanceList
        End Function


        Private _isRegistered As Boolean

        Protected Sub RegisterInstancesAndReset()
            ' Registration and the reset happen once per instance. Reset runs after
            ' RegisterInstances, so it also reaches the services just registered.
            If Not _isRegistered Then
                RegisterInstances()
                'IMPORTANT: This call is once per service
                '           Should not invoked during the main body of a service call,
                '           but before any request is made... a ONE OF call
                InstancesManager.Reset()
                _isRegistered = True
            End If
        End Sub

        Public Sub SaveAsync()
            Dim resultDto As MainBusinessDTO = Nothing

            Try
                ' Result is both the input and the output. TryCast passes Nothing to Save when
                ' Result is not a MainBusinessDTO.
                resultDto = Save(TryCast(Result, MainBusinessDTO))
                Result = resultDto
            Catch ex As Exception
                ' If Save throws, resultDto is still Nothing here, so Result is cleared rather
                ' than left holding the input DTO.
                Result = resultDto
                HandleAsyncError(ex)
            End Try
        End Sub

        Public Sub ValidateAsync()
            Dim resultList As IList(Of ErrorMessageDTO) = Nothing

            Try
                ' On failure, unlike SaveAsync, Result keeps the DTO that was passed in.
                resultList = Validate(TryCast(Result, MainBusinessDTO))
                Result = resultList
            Catch ex As Exception
                HandleAsyncError(ex)
            End Try
        End Sub

        Protected Sub HandleAsyncError(ex As Exception)
            ' The exception is recorded on the current Sage progress data rather than rethrown, so
            ' the async caller never sees it directly.
            Dim syData As Sage.ObjectStore.PersistentSYSProgressData = Sage.ObjectStore.ProgressData.Data

            syData.SetExceptionDataAndErrorState(ex)
            syData.Description = "Error"
        End Sub

        ''' <summary>
        ''' Insert/Update a record if specified
        ''' </summary>
        ''' <param name="businessDto"></param>
        ''' <remarks>
        ''' Before calling this method, if a new object is to be created, you should have already set a field 
        '''   in the DTO object calledd 'mode' with Crud.Created. Alternatively, if you have retrieved an
        '''   existing object, you should set the 'mode' field to Crud.Updated. If you have marked an object for
        '''   deletion you can either mark the object as Crud.Delete or call DeleteByToken on the object token
        ''' </remarks>
        Public Overridable Function InternalSave(businessDto As MainBusinessDTO) As MainBusinessDTO
            ' The default passes the DTO through unchanged. Subclasses supply the real insert or
            ' update.
            Return businessDto
        End Function

        ''' <summary>
        ''' Insert/Update a record if specified
        ''' </summary>
        ''' <param name="batchDTO"></param>
        ''' <remarks>
        ''' Before calling this method, if a new object is to be created, you should have already set a field 
        '''   in the DTO object calledd 'mode' with Crud.Created. Alternatively, if you have retrieved an
        '''   existing object, you should set the 'mode' field to Crud.Updated. If you have marked an object for
        '''   deletion you can either mark the object as Crud.Delete or call DeleteByToken on the object token
        ''' </remarks>
        Public Overridable Function Save(batchDTO As MainBusinessDTO) As MainBusinessDTO Implements Prilelia.Sage200.Server.Types.Interfaces.IBusinessServerAPI.Save
            ' The default returns Nothing. SaveAsync therefore sets Result to Nothing unless a
            ' subclass overrides this.
            Return Nothing
        End Function

        Public Overridable Function Validate(batchDTO As MainBusinessDTO) As IList(Of ErrorMessageDTO) Implements Prilelia.Sage200.Server.Types.Interfaces.IBusinessServerAPI.Validate
            ' The default returns Nothing rather than an empty list, meaning no messages.
            Return Nothing
        End Function

        Sub InvokeGC() Implements Prilelia.Sage200.Server.Types.Interfaces.IBusinessServerAPI.InvokeGC
            ' This only notifies subscribers. No collection happens here unless a handler performs
            ' one.
            RaiseEvent GCCollect()
        End Sub

        Protected Function RaiseValidationStart(batchDto As MainBusinessDTO) As Boolean
            Dim vsArgs As New ValidationStartArgument With {.ValidationObject = batchDto}

            RaiseEvent ValidationStart(vsArgs)
            ' All handlers share one argument object, so the value of Cancel after the last
            ' handler decides the result. With no handlers this returns True.
            Return (Not vsArgs.Cancel)
        End Function

        Protected Sub RaiseValidationEnd(batchDto As MainBusinessDTO)
            RaiseEvent ValidationEnd(New ValidationEndArgument With {.ValidationObject = batchDto})
        End Sub

        Protected Function RaiseSaveStart(batchDto As MainBusinessDTO) As Boolean
            Dim beforeSaveArgs As New BeforeSavingArgument With {.batchDto = batchDto}

            RaiseEvent SaveStart(beforeSaveArgs)
            ' True means saving may proceed, with the same rule as validation: the final Cancel
            ' value wins.
            Return (Not beforeSaveArgs.Cancel)
        End Function

        Protected Sub RaiseSaveEnd(batchDto As MainBusinessDTO)
            RaiseEvent SaveEnd(New AfterSavedArgument With {.batchDto = batchDto})
        End Sub

        Protected Function RaiseDeleteStart(sageObject As Object) As Boolean
            Dim beforeDeleteArgs As New BeforeDeleteArgument(sageObject)

            RaiseEvent DeleteStart(beforeDeleteArgs)
            ' True means deletion may proceed.
            Return (Not beforeDeleteArgs.Cancel)
        End Function

        Protected Sub RaiseDeleteEnd(sageObject As Object)
            RaiseEvent DeleteEnd(New AfterDeleteArgument(sageObject))
        End Sub

        Public Sub RaiseDownload(sageObject As Object, dto As Object) Implements Types.Interfaces.IBusinessServerAPI.RaiseDownload
            RaiseEvent Download(New DownloadArgument(sageObject, dto))
        End Sub

        Public Sub RaiseDispose(cleanup As CleanupType, dto As Object) Implements Types.Interfaces.IBusinessServerAPI.RaiseDispose
            RaiseEvent CleanupObjects(New DisposeArgument(dto, cleanup))
        End Sub
    End Class

    Friend Class SingleInstances
        ''' <summary>
        ''' This is shared by every instance in the AppDomain and keyed by name. A later
        ''' registration under the same name replaces the earlier one.
        ''' </summary>
        Friend Shared Instances As New Dictionary(Of String, IReset)
    End Class

    Public Class InstancesManager

        Shared Sub Reset()
            For Each kv As KeyValuePair(Of String, IReset) In SingleInstances.Instances
                ' Entries holding Nothing are skipped.
                If kv.Value IsNot Nothing Then kv.Value.Reset()
            Next
        End Sub

        Shared Sub Reset(excludeItem As IReset)
            If excludeItem Is Nothing Then Throw New ArgumentException("Invalid exclude list", "excludeItem")
            For Each kv As KeyValuePair(Of String, IReset) In SingleInstances.Instances
                ' Entries are matched with excludeItem.Equals, so whatever equality the excluded
                ' type defines decides what is skipped.
                If Not excludeItem.Equals(kv.Value) Then kv.Value.Reset()
            Next
        End Sub

        Shared Sub Reset(excludeList As IList(Of IReset))
            If excludeList Is Nothing Then Throw New ArgumentException("Invalid exclude list", "excludeList")
            For Each kv As KeyValuePair(Of String, IReset) In SingleInstances.Instances
                ' Exclusion uses the list's Contains, so it follows the items' equality.
                If Not excludeList.Contains(kv.Value) Then kv.Value.Reset()
            Next
        End Sub

        ''' <summary>
        ''' T only constrains the call. The instance is stored as given and is not checked against
        ''' T.
        ''' </summary>
        Shared Sub Register(Of T As IReset)(name As String, instance As IReset)
            If instance IsNot Nothing Then
                ' Re-registering a name overwrites it. A Nothing instance is ignored, so any
                ' earlier entry under that name stays in place.
                If SingleInstances.Instances.ContainsKey(name) Then
                    SingleInstances.Instances(name) = instance
                Else
                    SingleInstances.Instances.Add(name, instance)
                End If
            End If
        End Sub

        Shared Function Resolve(Of T As IReset)(name As String) As T
            If SingleInstances.Instances.ContainsKey(name) Then
                ' Throws InvalidCastException if the stored instance is not a T.
                Return CType(CObj(SingleInstances.Instances(name)), T)
            Else
                ' An unknown name throws a plain Exception rather than returning Nothing.
                Throw New Exception(String.Format("Key '{0}' not found in the instances list", name))
            End If
        End Function
    End Class

    Public Class DateTimeProvider : Implements IDateTimeProvider

        Public ReadOnly Property Now As Date Implements IDateTimeProvider.Now
            Get
                Return Clock.Now
            End Get
        End Property

        Public ReadOnly Property Today As Date Implements IDateTimeProvider.Today
            Get
                Return Clock.Today
            End Get
        End Property

        ''' <summary>
        ''' Nothing is cached, so there is nothing to reset.
        ''' </summary>
        Public Sub Reset() Implements IReset.Reset

        End Sub
    End Class

End Namespace
