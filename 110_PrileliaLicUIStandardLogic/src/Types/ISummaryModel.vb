Imports Prilelia.Licence.Online.Types

Namespace Global.Prilelia.Lic.UI.Standard.Types
''' <summary>
''' What the licence summary screen asks of the licence: the product summaries, the check-in,
''' the user's details and the error log.
''' </summary>
Public Interface ISummaryModel
    ReadOnly Property ExistingCheckInTask As Task
    Property LaunchRegistrationAction As Action
    ReadOnly Property OfflineActivationModel As IOfflineActivationModel
    Sub LaunchRegistration()
    Function LicenceExists() As Boolean
    Function GetSummaries() As List(Of LicenceSummary)
    Function CheckIn() As Task(Of Boolean)
    Function GetUserInfo() As UserInfo
    Sub SaveUserInfo(info As UserInfo)
    Function GetErrorLog() As String
End Interface
End Namespace
