Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Prilelia.Wpf
Imports System.Windows.Media.Animation
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.Sage200.Shared.Core
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Types.DTO
Imports Prilelia.Sage200.Types.Interfaces

Namespace Prilelia.Excelerator.Sage200.Shared.Controls
    ''' <summary>
    ''' WPF control that is its own DataContext and runs login and company selection through
    ''' delegates supplied by the host. Each step runs on a background worker while a fader
    ''' storyboard plays. The results come back as flags that OnWorkCompleted turns into calls to
    ''' the finished or failed callback.
    ''' </summary>
    Public Class LoginControl
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Callbacks take no arguments. LoginHandler and SelectCompanyHandler run inside DoWork on
        ''' the worker thread. FinishedHandler and LoginFailedHandler run from RunWorkerCompleted,
        ''' and CancelHander runs from the cancel command.
        ''' </summary>
        Public Delegate Sub ActionHandlerDelegate()
        ''' <summary>
        ''' None of the handler fields is checked for Nothing before it is invoked, so the host must
        ''' assign each one before the matching path can run.
        ''' </summary>
        Private _LoginHandler As ActionHandlerDelegate
        Private _LoginFailedHandler As ActionHandlerDelegate
        Private _SelectCompanyHandler As ActionHandlerDelegate
        Private _FinishedHandler As ActionHandlerDelegate
        Private _CancelHander As ActionHandlerDelegate

        Private _userLoginDetails As UserLoginDetails
        Private _message As String
        Private _isOk As Boolean
        Private _isSage2013AndHigher As Boolean
        Private _isAuthenticated As Boolean
        Private Property _isSage200 As Boolean
        Private _showBusy As Boolean
        ''' <summary>
        ''' _isLoginFinished and _isLoginFailed are set through LoginSuccessful and LoginFailed
        ''' while a run is in progress. OnWorkCompleted reads them and resets them to False.
        ''' </summary>
        Private _isLoginFinished As Boolean
        Private _isLoginFailed As Boolean
        Private _companies As IList
        Private _isEnable As Boolean = True
        ''' <summary>
        ''' The worker and _sb are created in the Loaded handler. StartUp and the login and
        ''' select-company commands must therefore not run before the control has loaded.
        ''' </summary>
        Dim _backgroundWorker As BackgroundWorker
        Private _selectedItem As Object
        ''' <summary>
        ''' Chooses which handler DoWork invokes: True runs LoginHandler, False runs
        ''' SelectCompanyHandler.
        ''' </summary>
        Private _isLogin As Boolean
        Private _sb As Storyboard

        Public Property LoginHandler() As ActionHandlerDelegate
            Get
                Return _LoginHandler
            End Get
            Set(ByVal value As ActionHandlerDelegate)
                _LoginHandler = value
            End Set
        End Property

        Public Property LoginFailedHandler() As ActionHandlerDelegate
            Get
                Return _LoginFailedHandler
            End Get
            Set(ByVal value As ActionHandlerDelegate)
                _LoginFailedHandler = value
            End Set
        End Property

        Public Property SelectCompanyHandler() As ActionHandlerDelegate
            Get
                Return _SelectCompanyHandler
            End Get
            Set(ByVal value As ActionHandlerDelegate)
                _SelectCompanyHandler = value
            End Set
        End Property

        Public Property FinishedHandler() As ActionHandlerDelegate
            Get
                Return _FinishedHandler
            End Get
            Set(ByVal value As ActionHandlerDelegate)
                _FinishedHandler = value
            End Set
        End Property

        Public Property CancelHander() As ActionHandlerDelegate
            Get
                Return _CancelHander
            End Get
            Set(ByVal value As ActionHandlerDelegate)
                _CancelHander = value
            End Set
        End Property

        ''' <summary>
        ''' PasswordBox.Password is not a bindable dependency property, so the stored password is
        ''' pushed into the box here and read back in OnLogin.
        ''' </summary>
        Public Property UserLoginDetails() As UserLoginDetails
            Get
                Return _userLoginDetails
            End Get
            Set(ByVal value As UserLoginDetails)
                _userLoginDetails = value
                If (value IsNot Nothing) Then
                    TxtPassword.Password = value.Password
                End If
            End Set
        End Property

        Public Property Message() As String
            Get
                Return _message
            End Get
            Set(ByVal value As String)
                _message = value
                RaisePropertyChange("Message")
            End Set
        End Property

        Public ReadOnly Property IsOK() As Boolean
            Get
                Return _isOk
            End Get
        End Property

        ''' <summary>
        ''' Raises HideLoginDetails because that property is computed from this flag.
        ''' </summary>
        Public Property IsSage2013AndHigher() As Boolean
            Get
                Return _isSage2013AndHigher
            End Get
            Set(ByVal value As Boolean)
                _isSage2013AndHigher = value
                RaisePropertyChange("HideLoginDetails")
            End Set
        End Property


        ''' <summary>
        ''' The button shows only while the user is not authenticated and not in 2013-and-higher
        ''' mode, where StartUp begins the login by itself.
        ''' </summary>
        Public ReadOnly Property LoginButtonVisibility() As Boolean
            Get
                Return Not _isAuthenticated AndAlso Not _isSage2013AndHigher
            End Get
        End Property

        ''' <summary>
        ''' When the company list is shown the result is True. Otherwise it is False only in
        ''' 2013-and-higher mode: authenticated gives True, unauthenticated and 2013+ gives False,
        ''' and unauthenticated without 2013+ gives True.
        ''' </summary>
        Public ReadOnly Property CancelButtonVisibility() As Boolean
            Get
                If ShowCompany Then
                    Return True
                ElseIf _isSage2013AndHigher Then
                    Return False
                End If
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The getter returns the negated flag, so a binding sees True until authentication is set.
        ''' The setter refreshes every property derived from the flag and clears the busy state,
        ''' which ends the animation when the company step appears.
        ''' </summary>
        Public Property IsAuthenticated() As Boolean
            Get
                Return Not _isAuthenticated
            End Get
            Set(ByVal value As Boolean)
                _isAuthenticated = value
                RaisePropertyChange("IsAuthenticated")
                RaisePropertyChange("ShowCompany")
                RaisePropertyChange("LoginButtonVisibility")
                RaisePropertyChange("CancelButtonVisibility")
                _showBusy = False
                RaisePropertyChange("ShowBusy")
            End Set
        End Property

        Public ReadOnly Property HideLoginDetails() As Boolean
            Get
                Return Not _isSage2013AndHigher
            End Get
        End Property

        Public Property IsSage200() As Boolean
            Get
                Return _isSage200
            End Get
            Set(ByVal value As Boolean)
                _isSage200 = value
                RaisePropertyChange("IsSage200")
            End Set
        End Property

        ''' <summary>Show Select Company Form</summary>
        Public Property ShowCompany() As Boolean
            Get
                Return _isAuthenticated
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        ''' <summary>Show busy animation form</summary>
        Public ReadOnly Property ShowBusy() As Boolean
            Get
                Return _showBusy
            End Get
        End Property

        ''' <summary>
        ''' Always the inverse of ShowBusy. RaisePropertyChange raises it automatically whenever
        ''' ShowBusy changes, so it needs no notification of its own.
        ''' </summary>
        Public ReadOnly Property IsBusy() As Boolean
            Get
                Return Not _showBusy
            End Get
        End Property


        ''' <summary>
        ''' Marks the run as finished so OnWorkCompleted calls FinishedHandler once the worker ends.
        ''' It also clears the busy state and disables the control.
        ''' </summary>
        Public Sub LoginSuccessful()
            _showBusy = False
            _isEnable = False
            RaisePropertyChange("IsEnable")
            RaisePropertyChange("ShowBusy")
            _isLoginFinished = True
        End Sub

        ''' <summary>
        ''' Marks the run as failed so OnWorkCompleted calls LoginFailedHandler. OnWorkCompleted
        ''' also calls this method itself when DoWork threw.
        ''' </summary>
        Public Sub LoginFailed()
            _showBusy = False
            _showBusy = False
            RaisePropertyChange("ShowBusy")
            _isLoginFailed = True
        End Sub

        ''' <summary>List of companies</summary>
        Public Property Companies() As IList
            Get
                Return _companies
            End Get
            Set(ByVal value As IList)
                ' The value must not be Nothing, because Count is read on it. If nothing is
                ' selected yet, the first item is picked: given three companies and no selection,
                ' item 0 becomes SelectedCompany. An empty list leaves the selection unchanged.
                _companies = value
                RaisePropertyChange("Companies")
                If (SelectedCompany Is Nothing AndAlso _companies.Count > 0) Then
                    SelectedCompany = (_companies(0))
                End If
            End Set
        End Property

        Public ReadOnly Property IsEnable() As Boolean
            Get
                Return _isEnable
            End Get
        End Property

        Private Sub LoginControl_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
            ' FindResource throws if the storyboard resource is missing. Setting DataContext to Me
            ' lets the XAML bind directly to these properties. The worker handlers are attached
            ' once, here.
            _sb = DirectCast(FindResource("FaderStoryboard"), Storyboard)
            Me.DataContext = Me
            _backgroundWorker = New BackgroundWorker
            AddHandler _backgroundWorker.DoWork, AddressOf DoWork
            AddHandler _backgroundWorker.RunWorkerCompleted, AddressOf OnWorkCompleted
        End Sub

        ''' <summary>
        ''' In 2013-and-higher mode the login starts immediately, with no credentials typed.
        ''' Otherwise the user-name box gets focus for manual entry.
        ''' </summary>
        Public Sub StartUp()
            If (_isSage2013AndHigher) Then
                _isLogin = True
                StartAnimation()
            Else
                TxtUserName.Focus()
            End If
        End Sub

        ''' <summary>
        ''' Starts the storyboard, marks the control busy and clears any earlier message before the
        ''' worker starts. BackgroundWorker.RunWorkerAsync throws InvalidOperationException if a
        ''' previous run is still active.
        ''' </summary>
        Private Sub StartAnimation()
            _sb.Begin()
            _showBusy = True
            Message = Nothing
            RaisePropertyChange("ShowBusy")
            _backgroundWorker.RunWorkerAsync()
        End Sub

        Public Property SelectedCompany() As Object
            Get
                Return _selectedItem
            End Get
            Set(value As Object)
                _selectedItem = value
                RaisePropertyChange("SelectedCompany")
            End Set
        End Property

        ''' <summary>
        ''' Enter in the user-name box only moves focus to the password box. Enter anywhere else
        ''' runs the login command, and Escape runs the cancel command.
        ''' </summary>
        Private Sub CatchControlKey(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
            If e.Key = Input.Key.Enter Then
                ' call the data bound command ... otherwise the validation will not execute
                If e.OriginalSource.Equals(TxtUserName) Then
                    TxtPassword.Focus()
                Else
                    LoginCommand.Execute(Nothing)
                End If
            ElseIf e.Key = Input.Key.Escape Then
                CancelCommand.Execute(Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Selecting all on focus lets typing replace a remembered user name or password instead of
        ''' appending to it.
        ''' </summary>
        Private Sub SelectAllTextOnGotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtUserName.GotFocus, TxtPassword.GotFocus
            If TypeOf sender Is PasswordBox Then
                DirectCast(sender, PasswordBox).SelectAll()
            Else
                DirectCast(sender, TextBox).SelectAll()
            End If
        End Sub

        Private Sub TxtUserName_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TxtUserName.TextChanged
            ' The OK button stays disabled until the user name contains a non-blank character, so
            ' "   " keeps it off.
            BtnOk.IsEnabled = (TxtUserName.Text.Trim.Length > 0)
        End Sub

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Every ShowBusy notification is followed by one for IsBusy, which keeps the two inverse
        ''' properties in step.
        ''' </summary>
        Private Sub RaisePropertyChange(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            If (propertyName = "ShowBusy") Then
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("IsBusy"))
            End If
        End Sub

        ''' <summary>
        ''' Runs on a thread-pool thread. An exception thrown by either handler is caught by
        ''' BackgroundWorker and reported through e.Error in OnWorkCompleted.
        ''' </summary>
        Private Sub DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
            If _isLogin Then
                LoginHandler.Invoke()
            Else
                SelectCompanyHandler.Invoke()
            End If
            _showBusy = False

        End Sub

        ''' <summary>
        ''' A worker error forces the failed path. If LoginSuccessful had already set the finished
        ''' flag, clearing it means only LoginFailedHandler runs. Each flag is reset after its
        ''' callback, so the next run starts clean.
        ''' </summary>
        Private Sub OnWorkCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
            If e.Error IsNot Nothing Then
                _isLoginFinished = False
                LoginFailed()
            End If
            If _isLoginFinished Then
                FinishedHandler.Invoke()
                _isLoginFinished = False
            End If
            If _isLoginFailed Then
                LoginFailedHandler.Invoke()

                _isLoginFailed = False
            End If
        End Sub

        Private _loginCommand As Input.ICommand
        Public ReadOnly Property LoginCommand() As Input.ICommand
            Get
                If _loginCommand Is Nothing Then
                    ' Created once and cached. The can-execute check reads
                    ' UserLoginDetails.UserName, so UserLoginDetails must be assigned before the
                    ' command is queried.
                    _loginCommand = New RelayCommand(AddressOf OnLogin, Function() Not String.IsNullOrWhiteSpace(UserLoginDetails.UserName))
                End If
                Return _loginCommand
            End Get
        End Property


        Private _selectCompanyCommand As Input.ICommand
        Public ReadOnly Property SelectCompanyCommnad() As Input.ICommand
            Get
                If _selectCompanyCommand Is Nothing Then
                    _selectCompanyCommand = New RelayCommand(AddressOf OnSelectCompany)
                End If
                Return _selectCompanyCommand
            End Get
        End Property

        Private _cancelCommand As Input.ICommand
        Public ReadOnly Property CancelCommand() As Input.ICommand
            Get
                If _cancelCommand Is Nothing Then
                    _cancelCommand = New RelayCommand(AddressOf OnCancel)
                End If
                Return _cancelCommand
            End Get
        End Property

        ''' <summary>
        ''' The user name is checked again here because CatchControlKey calls Execute directly,
        ''' without going through CanExecute. The password is copied from the box before the worker
        ''' starts so LoginHandler sees what was typed.
        ''' </summary>
        Private Sub OnLogin()
            If String.IsNullOrWhiteSpace(UserLoginDetails.UserName) Then
                CustomMessage.ShowMessage("Please enter user name.")
                Return
            End If
            UserLoginDetails.Password = TxtPassword.Password
            _isLogin = True
            StartAnimation()
        End Sub

        ''' <summary>
        ''' Runs SelectCompanyHandler on the worker with the same busy animation as login.
        ''' </summary>
        Private Sub OnSelectCompany()
            _isLogin = False
            StartAnimation()
        End Sub

        Private Sub OnCancel()
            CancelHander.Invoke()
        End Sub
    End Class
End Namespace
