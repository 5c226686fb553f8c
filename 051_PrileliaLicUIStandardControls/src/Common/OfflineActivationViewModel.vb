Imports Prilelia.Lic.UI.Common.Models
Imports Prilelia.Lic.UI.Standard.Types

Namespace Common
''' <summary>
''' Offline activation: shows this computer's registration code to send to Prilelia and takes
''' the activation code that comes back; only a code the licence accepts is written.
''' </summary>
Public Class OfflineActivationViewModel
    Inherits BaseViewModel

    Private ReadOnly _model As IOfflineActivationModel
    Private _registrationCode As String
    Private _activationCode As String
    Private _message As String

    ''' <summary>
    ''' Raised only after the licence has been written.
    ''' </summary>
    Public Event LicenceAccepted()

    Public Sub New(model As IOfflineActivationModel)
        _model = model
    End Sub

    Public Property RegistrationCode As String
        Get
            Return _registrationCode
        End Get
        Set(value As String)
            SetPropertyValue(NameOf(RegistrationCode), _registrationCode, value)
        End Set
    End Property

    Public Property ActivationCode As String
        Get
            Return _activationCode
        End Get
        Set(value As String)
            SetPropertyValue(NameOf(ActivationCode), _activationCode, value)
        End Set
    End Property

    Public Property Message As String
        Get
            Return _message
        End Get
        Set(value As String)
            SetPropertyValue(NameOf(Message), _message, value)
        End Set
    End Property

    ''' <summary>
    ''' Old code and message are cleared first so nothing from an earlier attempt stays on screen;
    ''' if the registration code cannot be made it is cleared and the message gives the reason.
    ''' </summary>
    Public Async Function Reset() As Task
        ActivationCode = Nothing
        Message = Nothing
        Try
            RegistrationCode = Await _model.GetRegistrationCode()
        Catch ex As Exception
            RegistrationCode = Nothing
            Message = "The registration code could not be made: " & ex.Message
        End Try
    End Function

    Public Sub Activate()
        ' The code is checked before anything is written; an invalid code leaves the licence
        ' untouched and raises no event.
        If Not _model.IsActivationCodeValid(ActivationCode) Then
            Message = "This activation code is not valid for this computer."
            Return
        End If
        ' An exception from WriteLicence is not caught here, so it reaches the caller and
        ' LicenceAccepted is not raised.
        _model.WriteLicence(ActivationCode)
        RaiseEvent LicenceAccepted()
    End Sub
End Class
End Namespace
