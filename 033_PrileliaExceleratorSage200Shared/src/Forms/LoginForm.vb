Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.Sage200.Shared.Core
Imports Prilelia.Sage200.Types.Interfaces

Namespace Prilelia.Excelerator.Sage200.Shared.Forms
''' <summary>
''' Dialog that hosts LoginControl1. It fills the control from stored authentication options and
''' writes the user's choices back after the dialog closes.
''' </summary>
Public Class LoginForm

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub


    ''' <summary>
    ''' Remembered credentials are loaded only when RememberMe is stored as True. The details are
    ''' saved and returned however the dialog was closed. With RememberMe off, User and Password are
    ''' saved as empty strings.
    ''' </summary>
    Public Function ShowLogin() As UserLoginDetails

        Dim optionProvider As IOptionsConfigurationProvider = New AuthenticationOptionsProvider

        Dim loginDetails = New UserLoginDetails()

        If optionProvider.GetBooleanValue("RememberMe") Then
            loginDetails.UserName = optionProvider.GetStringValue("User")
            loginDetails.Password = optionProvider.GetStringValue("Password")
            loginDetails.RememberMe = optionProvider.GetBooleanValue("RememberMe")
        End If

        lblTitle.Text = "Login"
        LoginControl1.UserLoginDetails = loginDetails

        ShowDialog()


        Dim options = optionProvider.Options

        ' These keys must already exist in the options collection, because they are written
        ' through its indexer.
        options.Keys("RememberMe").KeyValue = LoginControl1.UserLoginDetails.RememberMe

        options.Keys("User").KeyValue = If(LoginControl1.UserLoginDetails.RememberMe, LoginControl1.UserLoginDetails.UserName, String.Empty)
        options.Keys("Password").KeyValue = If(LoginControl1.UserLoginDetails.RememberMe, LoginControl1.UserLoginDetails.Password, String.Empty)

        optionProvider.Save(options)

        Return LoginControl1.UserLoginDetails

    End Function

    ''' <summary>
    ''' Passes through the hosted control's IsOK flag.
    ''' </summary>
    Public ReadOnly Property IsOK() As Boolean
        Get
            Return LoginControl1.IsOK
        End Get
    End Property
End Class
End Namespace
