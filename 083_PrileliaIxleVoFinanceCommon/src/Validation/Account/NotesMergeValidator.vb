' Acts as a merge step rather than a yes/no check. Its InternalValidate replaces the inherited
' one, joins the account's Notes lines into SingleNoteText with NotesUtils.Merged, and always
' passes.
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Common.Validation.Account.Utility

Namespace Validation.Account
    Public Class NotesMergeValidator(Of T As {AccountBaseDTO}) : Inherits MasterBaseYesNoValidator(Of T)

        Default Public Overrides ReadOnly Property GetCode(account As T) As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public Overrides ReadOnly Property MessageID As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public Overrides ReadOnly Property PropertiesValidated As List(Of String)
            Get
                Throw New NotImplementedException
            End Get
        End Property

        Protected Overrides Function InternalValidate(objectToValidate As T) As Boolean
            ' When Notes is Nothing, any existing SingleNoteText is left as it is; otherwise
            ' SingleNoteText is overwritten.
            If objectToValidate.Notes IsNot Nothing Then
                objectToValidate.SingleNoteText = NotesUtils.Merged(objectToValidate.Notes)

            End If
            Return True
        End Function
    End Class
End Namespace
