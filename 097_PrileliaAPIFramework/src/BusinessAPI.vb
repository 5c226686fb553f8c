Imports Prilelia.API.Framework.Exceptions
Imports Prilelia.API.Types
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.DTO.Base
Imports Prilelia.Logging
Imports Prilelia.API.Types.Licence
Imports System.Linq
Imports System.Collections.Generic
Imports Prilelia.API.Framework.Validation
Imports Prilelia.API.Types.Core
Imports Spring.Validation
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Core


''' <summary>
''' Business API class
''' </summary>
<CompanyPermissionRequired>
Partial Public MustInherit Class BusinessAPI : Implements IBusinessAPI, ILicencingAPI

#Region " Events - ILicencingAPI "

    Public Event LicenceChecked As ILicencingAPI.LicenceCheckedEventHandler Implements ILicencingAPI.LicenceChecked

#End Region

#Region " Properties "

    ''' <summary>
    ''' Gets or sets LicenceCheck
    ''' </summary>
    Public Property LicenceCheck() As ILicenceCheck
        Get
            Return Me._LicenceCheck
        End Get
        Set(ByVal value As ILicenceCheck)

            Me._LicenceCheck = value

        End Set
    End Property
    Private _LicenceCheck As ILicenceCheck

    ''' <summary>
    ''' Gets or sets MessageMapper
    ''' </summary>
    Public Property MessageMapper() As IMessageMapper
        Get
            Return Me._MessageMapper
        End Get
        Set(ByVal value As IMessageMapper)

            Me._MessageMapper = value

        End Set
    End Property
    Private _MessageMapper As IMessageMapper

    ''' <summary>
    ''' Gets or sets Logger
    ''' </summary>
    ''' <remarks>Property injected from the Spring.net configuration</remarks>
    Public Property Logger() As ILog
        Get
            Return Me._Logger
        End Get
        Set(ByVal value As ILog)

            Me._Logger = value

        End Set
    End Property
    Private _Logger As ILog

    ''' <summary>
    ''' Gets or sets UseLicenceAlgorithm
    ''' Value assigned will determine the application to
    ''' ..use simple NOL licence algorithm when 0
    ''' ..use NOL and financial and bank licence algorithm when 1
    ''' ..use NOL and financial and bank, SmartStyle licence algorithm when 2
    ''' </summary>
    Public Property UseLicenceAlgorithm() As Integer
        Get
            Return _UseLicenceAlgorithm
        End Get
        Set(value As Integer)
            _UseLicenceAlgorithm = value
        End Set
    End Property
    Private _UseLicenceAlgorithm As Integer

    ''' <summary>
    ''' Gets LicenceService
    ''' </summary>
    ''' <remarks>Read-Only</remarks>
    ReadOnly Property LicenceService() As ILicenceService Implements IBusinessAPI.LicenceService
        Get
            If _licenceService Is Nothing Then
                _licenceService = LicenceServiceFactory()
                ' A missing factory result raises an exception on every access, because
                ' nothing is cached until a service exists.
                If _licenceService Is Nothing Then
                    Throw New ServiceException("LicenceServiceFactory not configured.")
                End If
                ' LicenceCheck is handed over only when the service is first created.
                ' Assigning LicenceCheck afterwards does not reach the cached service.
                _licenceService.LicenceCheck = Me.LicenceCheck
            End If
            Return _licenceService
        End Get
    End Property



    ''' <summary>
    ''' Gets ValidationErrors
    ''' </summary>
    ''' <remarks>Top-level property</remarks>
    Public ReadOnly Property ValidationErrors() As ValidationErrors
        Get
            If Me._validationErrors Is Nothing Then
                ' After ResetValidationErrors, the next access starts a new, empty collection.
                Me._validationErrors = New ValidationErrors
            End If
            Return Me._validationErrors
        End Get
    End Property
    ''' <summary>
    ''' Resets ValidationErrors
    ''' </summary>
    ''' <remarks>Top level method</remarks>
    Public Sub ResetValidationErrors()
        ' Clean out MessageErrors
        Me._validationErrors = Nothing
    End Sub
    Private _validationErrors As ValidationErrors

    ''' <summary>
    ''' Property that provides an instance of a created error list to copy business errors to
    ''' </summary>
    ''' <returns></returns>
    Protected ReadOnly Property ErrorList() As List(Of ErrorMessageDTO)
        Get
            ' A new list is built on every access. Only entries stored under "errorList" that
            ' are DTOErrorMessage instances are kept, and with no errors the result is an
            ' empty list.
            Dim springErrorList As IEnumerable(Of DTOErrorMessage) = Me.ValidationErrors.GetErrors("errorList").OfType(Of DTOErrorMessage)()
            Dim dtoErrorList As New List(Of ErrorMessageDTO)
            Dim errorMessages As List(Of DTOErrorMessage) = springErrorList.ToList()
            CopyErrorDTOList(errorMessages, dtoErrorList)
            Return dtoErrorList
        End Get
    End Property

    ''' <summary>
    ''' Checks licence of the application feature and get licence data, if the licence throws and exception let the exception bubble up to the client.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' fires LicenceChecked event after checking licence.
    ''' </remarks>
    Public Function CheckLicence() As Boolean Implements ILicencingAPI.CheckLicence
        ' If there is no exception thrown for NOL licence check in this API it means that the licence is valid
        Dim licenceService As ILicenceService = Me.LicenceService
        ' Each call fetches fresh licence data and replaces what the previous call stored.
        _licenceDataDTO = licenceService.GetLicenceDTO()

        ' The event fires before the result is returned, so subscribers receive the data even
        ' when the product is unlicensed.
        RaiseEvent LicenceChecked(Me, _licenceDataDTO)

        Return _licenceDataDTO.IsLicenced
    End Function

    ''' <summary>
    ''' Gets or sets DemoLicenceExceeded
    ''' </summary>
    ''' <remarks>
    ''' a delegate method to display Upgrade licence dialogue after raising DemoLicenceExceeded event.
    ''' </remarks>
    Public Property DemoLicenceExceeded As Action Implements ILicencingAPI.DemoLicenceExceeded

    ''' <summary>
    ''' Gets or sets IsExcelerator
    ''' </summary>
    Public Property IsExcelerator As Boolean Implements ILicencingAPI.IsExcelerator
        Get
            Return _isExcelerator
        End Get
        Set(value As Boolean)
            _isExcelerator = value
        End Set
    End Property

    Public ReadOnly Property IsDemoLicence As Boolean
        Get
            ' This reads the data stored by the last CheckLicence call, so CheckLicence must
            ' run before this property is used.
            Return _licenceDataDTO.IsDemoLicence
        End Get
    End Property

    ''' <summary>
    ''' Invokes the DemoLicenceExceeded delegate when one is assigned.
    ''' </summary>
    Protected Sub RaiseDemoLicenceExceededEvent()
        ' The callback is a single Action property, not an event, so assigning it replaces any
        ' earlier handler.
        If DemoLicenceExceeded IsNot Nothing Then
            DemoLicenceExceeded.Invoke()
        End If
    End Sub

    ''' <summary>
    ''' Checks Demo or valid licence. throw exception if no licence available. raises DemoLicenceExceeded event if data exceeds the demo licence.
    ''' </summary>
    ''' <param name="baseDTO"></param>
    ''' <param name="allowedBaseLinesForDemo"></param>
    ''' <param name="allowedParentLinesForDemo"></param>
    ''' <param name="allowedDetailsLineForDemo"></param>
    ''' <returns></returns>
    Protected Overridable Function CheckValidLicence(baseDTO As MainBusinessDTO, ByVal allowedBaseLinesForDemo As Integer, ByVal allowedParentLinesForDemo As Integer, ByVal allowedDetailsLineForDemo As Integer) As Boolean
        ' The product code is used only to build the error messages below.
        Dim productCode As String = If(IsExcelerator,
            LicenceService.ProductCode, LicenceService.EnterpriseProductCode
        )

        ' A False result becomes an exception here, so callers never see False from this
        ' method.
        If Not Me.CheckLicence Then
            Throw New Exception($"{productCode} Error: Product not licenced")
        End If

        ' A demo licence takes precedence. The unrestricted demo callback runs only when
        ' IsDemoLicence is False.
        If IsDemoLicence Then

            ' The depth check uses allowedDetailsLineForDemo. RaiseDemoLicenceExceededEvent
            ' runs before the throw, so the upgrade dialogue is shown while the exception is
            ' still to come.
            If baseDTO IsNot Nothing AndAlso baseDTO.Children IsNot Nothing AndAlso ExceededNumberOfLines(baseDTO.Children, allowedDetailsLineForDemo) Then
                RaiseDemoLicenceExceededEvent()
                Throw New PrileliaLicenceException(String.Format(DemoLicenceMessage, productCode, allowedParentLinesForDemo))
            End If

        ElseIf IsUnrestrictedDemo Then
            RaiseUnrestrictedDemoLicenceEvent()
        End If

        Return True

    End Function

    ''' <summary>
    ''' Checks whether the list has number of lines exceeded the allowed number lines.
    ''' </summary>
    ''' <param name="childern"></param>
    ''' <param name="allowedNumberOflines"></param>
    ''' <returns>True if the list exceeds the allowed number lines, else False</returns>
    Private Function ExceededNumberOfLines(ByVal childern As IChildrenList, ByVal allowedNumberOflines As Integer) As Boolean

        If childern Is Nothing OrElse childern.Count = 0 Then
            Return False
        End If

        ' The test is strictly greater, so a list exactly at the limit passes. With a limit of
        ' 10, 10 lines are allowed and 11 fail. The same limit applies to every nested list,
        ' not to the total across levels.
        If childern.Count > allowedNumberOflines Then
            Return True
        End If

        ' This recurses into each line's own Children and stops at the first list over the
        ' limit. A document with 3 top lines, one of which holds 11 child lines, fails under a
        ' limit of 10.
        For Each line As IEditableBusinessObject In childern
            If ExceededNumberOfLines(line.Children, allowedNumberOflines) Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Gets total number of child list
    ''' </summary>
    ''' <param name="dto">Main Business DTO</param>
    Protected Function GetCount(ByVal dto As IEditableBusinessObject) As Integer
        ' Only direct children are counted, not nested lines. A missing object or child list
        ' counts as 0.
        If dto Is Nothing OrElse dto.Children Is Nothing Then
            Return 0
        End If

        '' get count of lines
        Dim count As Integer = dto.Children.Count
        Return count

    End Function

    ''' <summary>
    ''' Helper method to copy the Spring error message generated from Spring validation to 
    ''' ..the new error message format with codes and descriptions
    ''' </summary>
    ''' <param name="springErrorList">List of spring errors</param>
    ''' <param name="externalErrorList">Empty list of new error messages to be filled with the codes and 
    ''' ..description from the spring errors</param>
    Protected Sub CopyErrorDTOList(ByRef springErrorList As List(Of DTOErrorMessage), externalErrorList As List(Of ErrorMessageDTO))

        For Each err As DTOErrorMessage In springErrorList
            ' MessageMapper must be set before any errors are copied. Entries are appended, so
            ' the target list is not cleared first.
            externalErrorList.Add(MessageMapper.CreateErrorDTO(err))
        Next

    End Sub

    ''' <summary>
    ''' Writes debug message to the logger when log level is debug.
    ''' </summary>
    ''' <param name="message">Message that needs to be written</param>
    ''' <param name="ex">Optional exception</param>
    Protected Sub DebugLog(ByVal message As String, ByVal ex As Exception)
        ' Without an injected Logger, logging does nothing instead of failing. Whether Debug
        ' output is written depends on the logger's configured level.
        If Logger IsNot Nothing Then
            Logger.Debug(message, ex)
        End If
    End Sub

    ''' <summary>
    ''' Writes debug message to the logger when log level is debug.
    ''' </summary>
    ''' <param name="message">Message that needs to be written</param>
    Protected Sub DebugLog(ByVal message As String)
        Me.DebugLog(message, Nothing)
    End Sub

    ''' <summary>
    ''' Writes trace information.
    ''' </summary>
    ''' <param name="message">Message that needs to be written</param>
    Protected Sub TraceLog(ByVal message As String)
        ' As with DebugLog, a missing Logger makes this a no-op.
        If Logger IsNot Nothing Then
            Logger.Trace(message)
        End If
    End Sub

    ''' <summary>
    ''' Checks whether the licence type is unrestricted Demo Licence
    ''' </summary>
    ''' <returns></returns>
    Protected ReadOnly Property IsUnrestrictedDemo As Boolean
        Get
            ' Like IsDemoLicence, this depends on data stored by an earlier CheckLicence call.
            Return _licenceDataDTO.LicenceType = LicenceType.UnrestrictedDemo
        End Get
    End Property

    ''' <summary>
    ''' Raise event if it is unrestricted Demo Licence from the trigger code
    ''' </summary>
    Protected Sub RaiseUnrestrictedDemoLicenceEvent()
        ' An unassigned callback is skipped, so callers need not check it first.
        If UnrestrictedDemoLicence IsNot Nothing Then
            UnrestrictedDemoLicence.Invoke()
        End If
    End Sub

    Public Property UnrestrictedDemoLicence As Action

#End Region

#Region " Progress "

    Public Event Progress(sender As Object, e As ProgressEventArgs)

    Public Event HideProgressEvent(sender As Object, e As HideProgressEventArgs)

    Protected Overridable Sub ShowProgress(sender As Object, message As String)
        ' Each call raises the event with new arguments that carry the message as Description.
        RaiseEvent Progress(sender, New ProgressEventArgs() With {.Description = message})
    End Sub

    Protected Overridable Sub HideProgress(sender As Object)
        RaiseEvent HideProgressEvent(sender, New HideProgressEventArgs())
    End Sub
#End Region

#Region "Excelerator"
    Private _isExcelerator As Boolean

#End Region

End Class
