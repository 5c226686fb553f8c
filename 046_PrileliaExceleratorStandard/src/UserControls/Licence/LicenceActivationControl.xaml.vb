' Lets a user paste an activation code from the clipboard, check it through the licence activation
' service, and see one row per known module showing that module's licence. The constructor loads
' the service's current user and binds the control to itself, so property setters raise change
' notifications that refresh the bound view. A successful paste fills the name, company and module
' rows and enables activation. Any failure goes to ShowError, which disables activation. Activate
' writes the pasted code over the stored licence, reloads the details and closes the hosting
' Windows Forms form.
Option Compare Text

Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Prilelia.API.Types.Licence
Imports Prilelia.Excelerator.Standard.UserControls.Licence.Support
Imports Prilelia.Licence
Imports Prilelia.Licence.Online.Types

Namespace UserControls.Licence
	Partial Public Class LicenceActivationControl
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
		Public Sub RaisePropertyChanged(propertyName As String)
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		End Sub

		Private _licSvc As LicenceActivationService
		Private _canActivate As Boolean = False
		Private _activationCodeError As Boolean = False
		Public Sub New(modules As IDictionary(Of String, String), licSvc As LicenceActivationService)
			InitializeComponent()
			_licSvc = licSvc
			' The module map must be assigned before loading, because LoadFromUserDTO iterates it.
			_existingModules = modules
			LoadModulesLicenceDetails()

			Me.DataContext = Me
		End Sub

		Public Property CanActivate As Boolean
			Get
				Return _canActivate
			End Get
			Set(value As Boolean)
				_canActivate = value
				RaisePropertyChanged("CanActivate")
			End Set
		End Property

		Public Property ActivationCodeError As Boolean
			Get
				Return _activationCodeError
			End Get
			Set(value As Boolean)
				_activationCodeError = value
				RaisePropertyChanged("ActivationCodeError")
			End Set
		End Property

		''' <summary>
		''' These setters do not raise notifications, so LoadFromUserDTO raises them itself after
		''' assigning.
		''' </summary>
		Public Property FirstName As String = String.Empty
		Public Property LastName As String = String.Empty

		Public Property IssuedTo As String
			Get
				Return _issuedTo
			End Get
			Set(value As String)
				_issuedTo = value
				RaisePropertyChanged("IssuedTo")
			End Set
		End Property

		Private _issuedTo As String = String.Empty

		Public ReadOnly Property [Error]() As String
			Get
				Return _error
			End Get
		End Property

		Private _error As String

		Public Property Licences As List(Of ProductDTO) = New List(Of ProductDTO)

		Public Property LicenceXML As String
			Get
				Return _licenceXML
			End Get
			Set(value As String)
				_licenceXML = value
				RaisePropertyChanged("LicenceXML")
			End Set
		End Property

		Private _licenceXML As String
		''' <summary>
		''' Keys are passed to ProductDTO as the row name, and values are product codes matched
		''' against each licence's ProductCode.
		''' </summary>
		Private _existingModules As IDictionary(Of String, String)
		Private Sub PasteClicked(sender As Object, e As Windows.RoutedEventArgs)
			Try
				LicenceXML = System.Windows.Clipboard.GetText()
				' An exception from reading the clipboard, validating or reading the activation
				' falls through to ShowError, leaving CanActivate False.
				Dim user As UserDTO = _licSvc.ValidateActivationCode(LicenceXML)

				LoadFromUserDTO(user)

				Dim activation = _licSvc.GetActivation(LicenceXML)
				IssuedTo = activation.CompanyName
				CanActivate = True
				ActivationCodeError = False
				txtError.Visibility = Visibility.Collapsed
				_error = String.Empty
				' Error has no setter, so its change must be announced by hand after clearing the
				' backing field.
				RaisePropertyChanged("Error")
			Catch ex As Exception
				ShowError(ex)
			End Try
		End Sub

		Private Sub ShowError(ex As Exception)
			_error = ex.Message
			txtError.Visibility = Visibility.Visible
			CanActivate = False
			ActivationCodeError = True
			RaisePropertyChanged("Error")
		End Sub

		Private Sub Activate(sender As Object, e As Windows.RoutedEventArgs)
			' Activation only proceeds after a paste has succeeded.
			If CanActivate Then
				Try
					_licSvc.OverwriteLicence(LicenceXML)
					LoadModulesLicenceDetails()
					System.Windows.MessageBox.Show("Product has been activated")
					' The control is hosted in a Windows Forms form, so the sender's HwndSource
					' handle is used to find that form and close it.
					Windows.Forms.Control.FromChildHandle(DirectCast(PresentationSource.FromVisual(DirectCast(sender, System.Windows.Media.Visual)), System.Windows.Interop.HwndSource).Handle).FindForm().Close()
				Catch ex As Exception
					System.Windows.MessageBox.Show("Error on activating : " & ex.Message)
				End Try
			End If
		End Sub


		Private Function LoadModulesLicenceDetails() As UserDTO
			Return LoadFromUserDTO(_licSvc.GetUser())
		End Function

		Private Function LoadFromUserDTO(user As UserDTO) As UserDTO
			' A missing user is replaced by an empty one, so the code below never dereferences
			' Nothing.
			If user Is Nothing Then
				user = New UserDTO()
				user.Licences = New List(Of LicenceInfo)
			End If
			Licences = Nothing
			Dim colll = New List(Of ProductDTO)
			colUnrestircted.Visibility = Visibility.Collapsed
			' When the user has no licences, no module rows are built at all, rather than one
			' unlicensed row per module.
			If user.Licences.Count > 0 Then
				For Each kvp In _existingModules
					' Option Compare Text makes this match case-insensitive, so a module mapped to
					' "RPT" matches a licence coded "rpt". With no match, lic is Nothing and the
					' row has no licence.
					Dim lic = user.Licences.Where(Function(l) l.ProductCode = kvp.Value).FirstOrDefault
					Dim prd As New ProductDTO(kvp.Key, lic)

					colll.Add(prd)
					' The unrestricted column is shown if at least one row carries an unrestricted
					' licence.
					If prd.LicenceInfo IsNot Nothing AndAlso prd.IsUnrestricted Then
						colUnrestircted.Visibility = Visibility.Visible
					End If
				Next
			End If
			Licences = colll


			FirstName = user.FirstName
			LastName = user.LastName

			RaisePropertyChanged("FirstName")
			RaisePropertyChanged("LastName")
			RaisePropertyChanged("Licences")

			Return user
		End Function

		Private Sub OnClose(sender As Object, e As Windows.RoutedEventArgs)
			Windows.Forms.Control.FromChildHandle(DirectCast(PresentationSource.FromVisual(DirectCast(sender, System.Windows.Media.Visual)), System.Windows.Interop.HwndSource).Handle).FindForm().Close()
		End Sub
	End Class
End Namespace
