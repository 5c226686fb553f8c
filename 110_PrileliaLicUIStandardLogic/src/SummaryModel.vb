' Backs the licence summary screen by passing calls to the licence manager. These cover listing
' licences, checking a licence exists, reading the error log, storing user info and refreshing.
' Starting registration goes through a caller-supplied action.
Imports Prilelia.Lic.UI.Standard.Types
Imports Prilelia.Lic.Api.NonEnterprise.LicenceManager
Imports Prilelia.Licence.Online.Types

Public Class SummaryModel
    Implements ISummaryModel

    Private ReadOnly _licManager As ILicenceManager

    Public Sub New(licManager As ILicenceManager, offActModel As IOfflineActivationModel)
        _OfflineActivationModel = offActModel
        _licManager = licManager
    End Sub

    ''' <summary>
    ''' Returns the manager's current refresh task, so a caller can await a check-in already in
    ''' progress.
    ''' </summary>
    Public ReadOnly Property ExistingCheckInTask As Task Implements ISummaryModel.ExistingCheckInTask
        Get
            Return _licManager.RefreshTask
        End Get
    End Property

    Public Property LaunchRegistrationAction As Action Implements ISummaryModel.LaunchRegistrationAction

    Public ReadOnly Property OfflineActivationModel As IOfflineActivationModel Implements ISummaryModel.OfflineActivationModel

    ''' <summary>
    ''' LaunchRegistrationAction must be set first; if it is Nothing, this throws
    ''' NullReferenceException.
    ''' </summary>
    Public Sub LaunchRegistration() Implements ISummaryModel.LaunchRegistration
        LaunchRegistrationAction.Invoke
    End Sub

    Public Sub SaveUserInfo(info As UserInfo) Implements ISummaryModel.SaveUserInfo
        _licManager.UserStore.SetItem(info)
    End Sub

    Public Function GetErrorLog() As String Implements ISummaryModel.GetErrorLog
        Return _licManager.LogStore.GetItem()
    End Function

    Public Function GetSummaries() As List(Of LicenceSummary) Implements ISummaryModel.GetSummaries
        Return _licManager.GetAllLicences()
    End Function

    Public Function GetUserInfo() As UserInfo Implements ISummaryModel.GetUserInfo
        Return _licManager.UserStore.GetItem()
    End Function

    Public Function LicenceExists() As Boolean Implements ISummaryModel.LicenceExists
        Return _licManager.LicenceExists()
    End Function 

    ''' <summary>
    ''' Returns True whenever RefreshAsync completes. A failed refresh reaches the caller as an
    ''' exception from the await, not as False.
    ''' </summary>
    Public Async Function CheckIn() As Task(Of Boolean) Implements ISummaryModel.CheckIn
        Await _licManager.RefreshAsync()

        Return True
    End Function
End Class
