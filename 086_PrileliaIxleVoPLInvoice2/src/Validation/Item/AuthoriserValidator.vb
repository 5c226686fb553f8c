Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types.PL
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.PO
Imports Prilelia.IxleVo.Finance.Types

Namespace Validation.Item

	Public Class AuthoriserValidator
		Inherits SEDTOValidatorNew(Of PLInvoiceDTO)

		Private _POUserDAO As IPOUserDAO

		Public Property POUserDAO As IPOUserDAO
			Get
				Return _POUserDAO
			End Get
			Set(value As IPOUserDAO)
				_POUserDAO = value
			End Set
		End Property

		''' <summary>
		'''  When authorisation required this validates that the current user is an authoriser for total entered
		'''  Also checks that the user has an authority limit at least = total entered
		''' </summary>        
		Protected Overrides Function InternalValidate(objectToValidate As PLInvoiceDTO) As Boolean
			With objectToValidate
				' Parameters are set first so every message can show the authoriser and the total.
				Me.MessageParameters = New List(Of String)(New String() {.Authoriser, .ItemTotal.ToString()})

				Dim result As Boolean = True
				' Both settings must be exactly "YES". Otherwise any invoice passes, even with no
				' authoriser.
				If Me.SageConfig.GetString("POPLAUTVAL") = "YES" AndAlso _
				  Me.SageConfig.GetString("PO_INSTAL") = "YES" Then
					'Check for authority
					If String.IsNullOrWhiteSpace(.Authoriser) Then
						Me.AddMessage("AuthoriserValidator.AuthoriserMandatoryError")
						result = False
					Else

						' The lookup uses the authoriser code on the invoice.
						Dim currentUser As POUserDTO
						currentUser = POUserDAO.GetData(.Authoriser)
						' An unknown user, or one without AllowInvoice, fails at once and the
						' limit is not checked.
						If currentUser Is Nothing OrElse Not currentUser.AllowInvoice Then
							'Not an authoriser
							Me.AddMessage("AuthoriserValidator.InvalidAuthoriser")
							Return False
						End If
						'Check signing amount
						If .ItemTotal > currentUser.InvoiceLimit Then
							'Over amount for this user
							Me.AddMessage("AuthoriserValidator.OverAuthoriserLimit")
							' A total equal to the limit passes. For example, 500 against a limit
							' of 500 is allowed, but 500.01 is rejected.
							Return False
						End If
					End If
				End If
				Return result
			End With
		End Function

	End Class
End Namespace
