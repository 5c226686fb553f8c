' Tests the validator's own FieldValueToValidate against FieldValues. The caller sets both;
' neither is read from the DTO passed to Validate. The subclass supplies MessageID.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace Validation.Account
    Public MustInherit Class InListValidator(Of T As {AccountBaseDTO})
        Inherits SEDTOValidator(Of T)

        Public Property FieldValues As New List(Of String)

        Public Property FieldValueToValidate As String

        Public MustOverride ReadOnly Property MessageID As String

        Protected Overrides Function Validate(objectToValidate As T) As Boolean
            ' Nothing passes. Any other value fails if FieldValues lacks it, so a blank value
            ' passes only when FieldValues holds it and IgnoreBlankData stays True.
            If Me.FieldValueToValidate Is Nothing Then
                Return True
            End If

            If Not Me.FieldValues.Contains(Me.FieldValueToValidate) OrElse
                (String.IsNullOrWhiteSpace(Me.FieldValueToValidate) AndAlso Not Me.IgnoreBlankData) Then
                Me.AddMessage(Me.MessageID)
                Return False
            End If

            Return True
        End Function

        Protected Overrides ReadOnly Property BaseProperties As String()
            Get
                Return Nothing
            End Get
        End Property

        Protected Overridable ReadOnly Property IgnoreBlankData As Boolean
            Get
                Return True
            End Get
        End Property
    End Class
End Namespace
