Imports System.Reflection
Imports Prilelia.API.Common
Imports Prilelia.API.Common.Validation
Imports Prilelia.API.Framework
Imports Prilelia.API.Types
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.DTO.Base
Imports Sage.Accounting
Imports Sage.Accounting.CurrenciesFactory
Imports Sage.Accounting.Framework
Imports Sage.MMS.BusinessObjects
Imports Sage.MMS.Licencing
Imports Prilelia.Plugin.Core
Imports Spring.Context
Imports System.ComponentModel
Imports System.Threading
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.Logging
Imports Prilelia.Sage200.Server
Imports Sage.Accounting.Exceptions.Financials
Imports Prilelia.Sage200.Types
Imports Prilelia.Sage200.Types.Attributes
Imports Prilelia.Sage200.Types.Interfaces
Imports Sage.ObjectStore
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Server.Types.Interfaces
Imports Prilelia.Sage200.Utility
Imports System.Web.Services.Protocols

Namespace Core
    Partial Public MustInherit Class BusinessAPI(Of T As {Prilelia.Sage200.Server.BusinessServerAPI})
        Inherits Prilelia.API.Framework.BusinessAPI
        Implements Prilelia.Sage200.Types.Interfaces.IBusinessAPI
        Implements Prilelia.Sage200.Types.Interfaces.IPluginMapper
        Implements IWarningValidator
        Implements Prilelia.DTO.Base.Interfaces.IIgnorableEventRaiser

        Private _businessServerApi As T
        ''' <summary>
        ''' {0} is the product code and {1} the limit exceeded, so a limit of 5 gives "... maximum
        ''' of 5 lines".
        ''' </summary>
        Private Const DemoLicenceMessage As String = "{0} Error: Demo licences are limited to a maximum of {1} lines"

        ''' <summary>
        ''' Created on first read through CreateServerAPIInstance; later reads return the same
        ''' instance.
        ''' </summary>
        Public ReadOnly Property BusinessServerAPI As T
            Get
                If _businessServerApi Is Nothing Then
                    _businessServerApi = CreateServerAPIInstance()
                End If
                Return _businessServerApi
            End Get
        End Property

#Region "Interface implementation"

        Public Property SageApplication As SageApplication Implements IBusinessAPI.SageApplication
        Public Property SageDetailsProvider As ISageDetailsProvider Implements ICoreAPI.SageDetailsProvider
#End Region

#Region "IInjectpropertyNeeds"

        Public Property MessageSource As Spring.Context.IMessageSource
        Public Property PluginsPath As IPluginsPath Implements IInjectPropertyNeeds.PluginsPath
        Public Property ClientSideValidator As IDTOValidatorGroup
        Public Property ModuleName As String Implements IBusinessAPI.ModuleName

#End Region

#Region "Demo and licencing and server setup"

        'Validate that we are actually connected to the SAA
        Protected Function ValidateConnected(throwErrorOnNotConnected As Boolean) As Boolean
            ' Throws only when asked to; otherwise the caller decides from the returned flag.
            Dim connected = Sage.Accounting.Application.IsConnected
            If Not connected Then
                If throwErrorOnNotConnected Then
                    Throw New Exception("Not connected.")
                End If
            End If
            Return connected
        End Function

        ''' <summary>
        ''' Applies one limit both to the header count and to each child's detail count.
        ''' </summary>
        Protected Overridable Function CheckValidLicence(modName As String, ByVal batchDTO As Prilelia.DTO.Base.Core.IMainBusinessObject, allowedDemoLines As Integer) As Boolean
            Return CheckValidLicence(batchDTO, allowedDemoLines, allowedDemoLines)
        End Function


        ''' <summary>
        ''' This implementation returns True or throws; it throws when the product is unlicensed or
        ''' a demo limit is exceeded. Overrides may return False, which Save and Validate treat as
        ''' unlicensed.
        ''' </summary>
        Protected Overridable Function CheckValidLicence(ByVal batchDTO As Prilelia.DTO.Base.Core.IMainBusinessObject, allowedParentLinesForDemo As Integer, allowedDetailsLineForDemo As Integer) As Boolean


            ' The product code only labels the error messages.
            Dim productCode As String = If(IsExcelerator, LicenceService.ProductCode, LicenceService.EnterpriseProductCode)

            If Not CheckLicence() Then Throw New Exception($"{productCode} Error: Product not licenced")
            ' Line limits apply only to a demo licence; an unrestricted demo just raises its event
            ' and passes.
            If IsDemoLicence Then


                ' A null batch, or one without children, skips the demo line checks.
                If batchDTO IsNot Nothing AndAlso batchDTO.Children IsNot Nothing Then
                    ' With a limit of 5, a batch whose count is 6 raises the event and throws
                    ' before anything is validated or saved.
                    If GetCount(batchDTO) > allowedParentLinesForDemo Then
                        RaiseDemoLicenceExceededEvent()
                        Throw New Exception(String.Format(DemoLicenceMessage, productCode, allowedParentLinesForDemo))
                    End If

                    ' Each child is checked against the detail limit, and the first child over it
                    ' stops the whole batch. Every child must be an IEditableBusinessObject or
                    ' Cast throws.
                    If batchDTO.Children.Cast(Of Prilelia.DTO.Base.Core.IEditableBusinessObject).Any(Function(item) GetCount(item) > allowedDetailsLineForDemo) Then
                        RaiseDemoLicenceExceededEvent()
                        Throw New Exception(String.Format(DemoLicenceMessage, productCode, allowedDetailsLineForDemo))
                    End If
                End If

            ElseIf IsUnrestrictedDemo Then
                RaiseUnrestrictedDemoLicenceEvent()
            End If
            Return True
        End Function


        <ClearCompanyCacheAttribute>
        Public Overrides Function Save(batchDTO As MainBusinessDTO) As MainBusinessDTO
            ' The licence check comes first, so an unlicensed or oversized demo batch is rejected
            ' before any validation; the demo limit here is 5 header and 5 detail lines.
            If Not CheckValidLicence(batchDTO, 5, 5) Then Throw New Exception("Product not licenced")
            ' On failure the batch comes back with mapped client-side errors and is never sent to
            ' the server.
            If Not CheckClientSideValidator(batchDTO, True) Then Return batchDTO
            ' Ignore flags must be set before the batch leaves, so the server sees which rows to
            ' skip.
            SetIgnoredItem(batchDTO)
            ' Online installations go through the portal with progress polling; otherwise the
            ' server API runs in process.
            If SageDetailsProvider.IsSageOnline() Then
                batchDTO = RunAsync(batchDTO, "SaveAsync")
            Else
                batchDTO = BusinessServerAPI.Save(batchDTO)
            End If
            ' Maps messages across the whole tree, including nested batch children.
            MapMessagesInBatch(batchDTO)
            Return batchDTO
        End Function

        ''' <summary>
        ''' Returns True when no client validator is configured. FastValidate is stored on the
        ''' shared validator, so it keeps the value from the last call.
        ''' </summary>
        Protected Overridable Function CheckClientSideValidator(batchDTO As MainBusinessDTO, fastValidate As Boolean) As Boolean
            If ClientSideValidator IsNot Nothing Then
                ClientSideValidator.FastValidate = fastValidate
                If Not ClientSideValidator.Validate(batchDTO) Then
                    MapMessagesInList(batchDTO.ErrorList)
                    Return False
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Validate the dbto against validation rule set in config file and default API validation
        ''' </summary>
        ''' <param name="batchDTO"></param>
        ''' <returns></returns>
        Public Overrides Function Validate(batchDTO As MainBusinessDTO) As IList(Of ErrorMessageDTO)
            If Not CheckValidLicence(batchDTO, 5, 5) Then Throw New Exception("Product not licenced")
            ' Full rather than fast validation; on failure the batch's own error list is returned.
            If Not CheckClientSideValidator(batchDTO, False) Then Return batchDTO.ErrorList

            SetIgnoredItem(batchDTO)
            Dim result As IList(Of ErrorMessageDTO)

            If SageDetailsProvider.IsSageOnline() Then
                result = RunAsync(batchDTO, "ValidateAsync")
            Else
                result = BusinessServerAPI.Validate(batchDTO)
            End If
            ' Only the returned list is mapped, not the messages held by child batches.
            MapMessagesInList(result)
            Return result
        End Function

        Protected Sub SetIgnoredItem(baseDto As MainBusinessDTO)
            ' A null batch, or one with no children, has nothing to flag.
            If baseDto Is Nothing Then Return
            If baseDto.Children Is Nothing Then Return
            If baseDto.Children.Count <= 0 Then Return

            Dim checkInCanIgnoreItem As Predicate(Of BusinessDTO) = AddressOf CanBeIgnored
            'Always ignore row if ActionIfNoValidLines = 1(Ignore) and there is no valid line after validating
            'This is used in combination with ValidationGroup attribute, so items with errors have already been removed 
            For Each row As IDtoOptions In baseDto.Children
                ' Overwrites IsIgnored on every row, so flags from an earlier pass are reset. With
                ' the base CanBeIgnored, no row is ignored.
                row.IsIgnored = row.ActionIfNoValidLines = NoValidLinesAction.Ignore AndAlso checkInCanIgnoreItem(row)
            Next
        End Sub

        ''' <summary>
        ''' Override to decide when a row has no valid lines left.
        ''' </summary>
        Protected Overridable Function CanBeIgnored(dto As BusinessDTO) As Boolean
            Return False
        End Function
#End Region

#Region "SingleBatchApi overrides"

        ''' <summary>
        ''' Only usable when Sage is online, because GetPortalObject returns Nothing otherwise.
        ''' Returns the server API's Result after the call, which may be a different object from the
        ''' one passed in.
        ''' </summary>
        Protected Function RunAsync(obj As Object, methodName As String, Optional parameters As String() = Nothing) As Object
            Dim portalObject = GetPortalObject()
            ' The payload reaches the server through Result before the call starts; parameters
            ' carry only strings.
            BusinessServerAPI.Result = obj
            Dim progressMonitor As IProgressManager = CType(portalObject.CallMethodAsync(BusinessServerAPI, methodName, parameters), IProgressManager)
            Dim progressWorker = New BackgroundWorker() With {.WorkerSupportsCancellation = True}
            Dim autoEvent As New System.Threading.AutoResetEvent(False)

            Dim workerException As Exception = Nothing
            AddHandler progressWorker.DoWork, Sub(sender, e)
                                                     Dim result = ""
                                                     Dim data As ProgressData
                                                     Try
                                                     Do
                                                         ' Polls once a second; progress text is forwarded
                                                         ' only when it changes and is not blank.
                                                         Threading.Thread.Sleep(1000)
                                                         data = progressMonitor.GetProgress
                                                         If Not data.Description.Equals(result) AndAlso (Not String.IsNullOrWhiteSpace(data.Description)) Then
                                                             result = data.Description
                                                             DTOBaseUtils.DebugPrint($"Progress Details: {result}")
                                                             ShowProgress(BusinessServerAPI, result)
                                                         End If
                                                         ' An "Error" description ends polling; the exception
                                                         ' is kept and rethrown on the calling thread once
                                                         ' the result has been collected.
                                                         If data.Description = "Error" Then
                                                             workerException = data.GetException()
                                                             ShowProgress(BusinessServerAPI, "Error occurred")
                                                             progressMonitor.GetResult()
                                                             obj = DirectCast(BusinessServerAPI, BusinessServerAPIBase).Result
                                                             progressMonitor.Close()
                                                             CType(sender, BackgroundWorker).CancelAsync()
                                                             Exit Do
                                                         End If
                                                     Loop While data.IsFinished = False AndAlso data.CurrentStatus <> ProgressStatusEnum.Cancelled
                                                     ShowProgress(BusinessServerAPI, "Finished")
                                                     progressMonitor.GetResult()
                                                     obj = DirectCast(BusinessServerAPI, BusinessServerAPIBase).Result
                                                     progressMonitor.Close()
                                                     ' This releases the waiting caller, and is reached
                                                     ' both after normal completion and after an "Error"
                                                     ' exit from the loop, and also when polling throws.
                                                     Catch ex As Exception
                                                         workerException = If(workerException, ex)
                                                     Finally
                                                         autoEvent.Set()
                                                     End Try

                                                 End Sub
            AddHandler progressWorker.RunWorkerCompleted, Sub(sender, e)
                                                                 progressMonitor.Close()
                                                             End Sub
            progressWorker.RunWorkerAsync()
            ' Blocks the calling thread until the worker signals through autoEvent, so RunAsync is
            ' synchronous to its caller.
            autoEvent.WaitOne()
            Thread.Sleep(1000)
            ' Server-side exceptions surface here, after the worker has read Result and closed the
            ' monitor.
            If workerException IsNot Nothing Then
                Throw workerException
            End If

            Return obj
        End Function

#End Region

#Region "Plugins"


        Private _pluginsApi As List(Of IPluginServerAPI)

        ''' <summary>
        ''' Loaded once from the customisation plugin path, then the same list is returned.
        ''' </summary>
        Private Function GetPlugins() As IList(Of IPluginServerAPI)

            If _pluginsApi Is Nothing Then
                Dim loader = New PluginLoader(Of IPluginServerAPI)
                _pluginsApi = loader.LoadServerAPI(Of IPluginServerAPI)(PluginsPath.GetCustomisationPluginPath())

            End If
            Return _pluginsApi
        End Function


#End Region

#Region "Version information"

        Public Overridable Function GetSageVersion() As Integer
            Return SageApplication.SageVersion
        End Function

#End Region

#Region "Offline Methods"
        ''' <summary>
        ''' Method to reduce code duplication
        ''' </summary>
        ''' <returns>ClientPortal to be used for Portal calls</returns>
        Protected Function GetPortalObject() As Object
            If SageDetailsProvider.IsSageOnline() Then
                ' Finds the ClientPortal type by name in the Sage.ObjectStore assembly and reads
                ' its static Portal property by reflection; if the type is absent, GetProperty is
                ' called on Nothing and throws.
                Dim types() = GetType(Sage.ObjectStore.Connection).Assembly.GetTypes()
                Return types.FirstOrDefault(Function(typeItem)
                                                Return typeItem.Name = "ClientPortal"
                                            End Function).GetProperty("Portal", BindingFlags.Static Or BindingFlags.[Public]).GetValue(Nothing, Nothing)
            End If
            ' Offline there is no portal object.
            Return Nothing
        End Function

#End Region

#Region "Mapping"

        ''' <summary>
        ''' Recurses only into children that are themselves MainBusinessDTO; messages on other
        ''' children are left unmapped.
        ''' </summary>
        Protected Sub MapMessagesInBatch(batchDTO As MainBusinessDTO)
            MapMessagesInList(batchDTO.ErrorList)

            If batchDTO.Children IsNot Nothing Then
                For Each child In batchDTO.Children
                    If TypeOf child Is MainBusinessDTO Then
                        MapMessagesInBatch(DirectCast(child, MainBusinessDTO))
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' errList must not be null.
        ''' </summary>
        Protected Sub MapMessagesInList(errList As List(Of ErrorMessageDTO))
            For Each reason In errList
                MessageMapper.MapErrorMessage(reason)
            Next
        End Sub
#End Region

#Region "Progress Page related"
        Private Sub CallGC()
            GC.Collect()
            Thread.Sleep(2000)
        End Sub

        Private Sub HideProgressMessageHandler()
            HideProgress(BusinessServerAPI)
        End Sub

        Private Sub ShowProgressHandler(message As String)
            ShowProgress(BusinessServerAPI, message)
        End Sub
#End Region

#Region "Common Object subscription"

        Protected Overridable Sub RegisterObjects(api As T)

        End Sub


#End Region


#Region "IWarningValidator interface"

        Private Sub CommonHandler(args As WarningEventArgs)
            ' A description that is already set is kept; only blank ones are filled from the
            ' message source by id and parameters.
            If String.IsNullOrWhiteSpace(args.WarningData.Description) Then
                args.WarningData.Description = MessageSource.GetMessage(args.WarningData.MessageId, args.WarningData.Parameters)
            End If
            RaiseEvent WarningEvent(args)
        End Sub

#End Region

#Region "Security related API.  To be overriden if more granularity is needed"


        ''' <summary>
        ''' Returns whether the user is able to amend data in this
        ''' module.    Expected to be called before allowing entry 
        ''' into the module.
        ''' </summary>
        ''' <remarks>When overriding this method, be sure to remember to call
        ''' the ValidateConnected() method, otherwise Sage users will not be
        ''' able to run the dashboard.</remarks>
        Public Overridable Function CanAmend() As Boolean
            ' Online, the permission is asked of the server through the portal; offline, the
            ' server API answers in process.
            If SageDetailsProvider.IsSageOnline() Then
                Return GetPortalObject().CallMethod(BusinessServerAPI, "CanAmend", Nothing)
            Else
                Return DirectCast(BusinessServerAPI, BusinessServerAPIBase).CanAmend()
            End If
        End Function

        ''' <summary>
        ''' Returns whether the user is able to delete data in this
        ''' module.    Expected to be called before allowing entry 
        ''' into the module.
        ''' </summary>
        ''' <remarks>When overriding this method, be sure to remember to call
        ''' the ValidateConnected() method, otherwise Sage users will not be
        ''' able to run the dashboard.
        ''' </remarks>
        Public Overridable Function CanDelete() As Boolean
            If SageDetailsProvider.IsSageOnline() Then
                Return GetPortalObject().CallMethod(BusinessServerAPI, "CanDelete", Nothing)
            Else
                Return DirectCast(BusinessServerAPI, BusinessServerAPIBase).CanDelete()
            End If
        End Function

        ''' <summary>
        ''' Returns whether the user is able to amend data in this
        ''' module.    Expected to be called before allowing entry 
        ''' into the module.
        ''' </summary>
        ''' <remarks>When overriding this method, be sure to remember to call
        ''' the ValidateConnected() method, otherwise Sage users will not be
        ''' able to run the dashboard.</remarks>
        Public Overridable Function CanAdd() As Boolean
            If SageDetailsProvider.IsSageOnline() Then
                Return GetPortalObject().CallMethod(BusinessServerAPI, "CanAdd", Nothing)
            Else
                Return DirectCast(BusinessServerAPI, BusinessServerAPIBase).CanAdd()
            End If
        End Function

        ''' <summary>
        ''' Returns whether the user is able to enquire on the module.
        ''' Expected to be called before allowing entry 
        ''' into the module.
        ''' </summary>
        ''' <remarks>When overriding this method, be sure to remember to call
        ''' the ValidateConnected() method, otherwise Sage users will not be
        ''' able to run the dashboard.</remarks>
        Public Overridable Function CanEnquiry() As Boolean
            If SageDetailsProvider.IsSageOnline() Then
                Return GetPortalObject().CallMethod(BusinessServerAPI, "CanEnquiry", Nothing)
            Else
                Return DirectCast(BusinessServerAPI, BusinessServerAPIBase).CanEnquiry()
            End If
        End Function


        ''' <summary>
        ''' Returns whether the user is able to browse records.
        ''' Expected to be called before allowing entry 
        ''' into the module.
        ''' </summary>
        ''' <remarks>When overriding this method, be sure to remember to call
        ''' the ValidateConnected() method, otherwise Sage users will not be
        ''' able to run the dashboard.</remarks>
        Public Overridable Function CanBrowse() As Boolean
            If SageDetailsProvider.IsSageOnline() Then
                Return GetPortalObject().CallMethod(BusinessServerAPI, "CanBrowse", Nothing)
            Else
                Return DirectCast(BusinessServerAPI, BusinessServerAPIBase).CanBrowse()
            End If
        End Function

        ''' <summary>
        ''' Returns whether entry into the module 
        ''' requires access.  
        ''' In the main accounts program some modules can be entered without 
        ''' recourse to the security system, this has always been a required feature 
        ''' of programs trading with the public.  An example is the Sales Order 
        ''' Processing module for cash sales.  
        ''' By overriding this method in the appropriate modules those modules will be 
        ''' uncontrolled.
        ''' </summary>
        ''' <returns>True if this module is security protected, false if uncontrolled.</returns>
        ''' <remarks>This requires a call to Sage.</remarks>
        Public Overridable Function NeedAccess() As Boolean
            If SageDetailsProvider.IsSageOnline() Then
                Return GetPortalObject().CallMethod(BusinessServerAPI, "CanAccess", Nothing)
            Else
                Return DirectCast(BusinessServerAPI, BusinessServerAPIBase).NeedAccess()
            End If
        End Function


        ''' <summary>
        ''' Handles the Reset method for the module.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub Reset()
        End Sub

#End Region

        Public Event WarningEvent(obj As WarningEventArgs) Implements IWarningValidator.WarningEvent
    End Class

End Namespace
