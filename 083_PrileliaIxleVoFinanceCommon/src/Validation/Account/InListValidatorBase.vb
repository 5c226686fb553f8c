' Runs the same list check as InListValidator, but is built on SEDTOValidatorBase and entered
' through InternalValidate. FieldValues and FieldValueToValidate are set on the validator, not
' taken from the DTO.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace Validation.Account
    Public MustInherit Class InListValidatorBase(Of T As {AccountBaseDTO})
        Inherits SEDTOValidatorBase(Of T)

        Public Property FieldValues As New List(Of String)

        Public Property FieldValueToValidate As String

        Public MustOverride ReadOnly Property MessageID As String

        Protected Overrides Function InternalValidate(objectToValidate As T) As Boolean
            If Me.FieldValueToValidate Is Nothing Then
                Return True
            End If

            ' Example: with FieldValues {"A", "B"}, "C" fails and "a" fails because Contains is
            ' case-sensitive. "" fails unless the list holds it.
            If Not Me.FieldValues.Contains(Me.FieldValueToValidate) OrElse
                (String.IsNullOrWhiteSpace(Me.FieldValueToValidate) AndAlso Not Me.IgnoreBlankData) Then
                Me.AddMessage(Me.MessageID)
                Return False
            End If

            Return True
        End Function

        Protected Overridable ReadOnly Property IgnoreBlankData As Boolean
            Get
                Return True
            End Get
        End Property
    End Class
End Namespace
