Namespace Global.Prilelia.Lic.UI.Standard.Types
''' <summary>
''' What the offline activation screens ask of the licence: the registration code to send to
''' Prilelia, and the check and writing of the activation code that comes back.
''' </summary>
Public Interface IOfflineActivationModel
    Function GetRegistrationCode() As Task(Of String)
    Function IsActivationCodeValid(activationCode As String) As Boolean
    Sub WriteLicence(licenceXml As String)
End Interface
End Namespace
