' Adds no validation logic of its own. It only supplies three things to MasterBaseYesNoValidator:
' the customer's CommentOnlyInvoices value, the message ID for an invalid value, and the name of
' the property it covers.
Imports Prilelia.API.Common.Validation
Imports Prilelia.API.Methods.Types
Imports Prilelia.IxleVo.Finance.Common.Validation.Account
Imports Prilelia.IxleVo.Finance.Types.Data

Public Class CommentOnlyInvoicesValidator
    Inherits MasterBaseYesNoValidator(Of CustomerDTO)
#Region "Implementation"
#Region "Properties"

    Default Public Overrides ReadOnly Property GetCode(ByVal objectToValidate As CustomerDTO) As String
        Get
            Return objectToValidate.CommentOnlyInvoices
        End Get
    End Property

    Public Overrides ReadOnly Property MessageID() As String
        Get
            Return "CommentOnlyInvoicesValidatorException.InvalidCommentOnlyInvoices"
        End Get
    End Property

    Public Overrides ReadOnly Property PropertiesValidated() As List(Of String)
        Get
            ' A new list is built on every read, so a caller that changes the returned list cannot
            ' affect later reads.
            Return New List(Of String) From {"CommentOnlyInvoices"}
        End Get
    End Property
#End Region
#End Region
End Class
