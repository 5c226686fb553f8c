' Checks that a code taken from an account DTO by the subclass's GetCode is Y or N, and adds the
' subclass's MessageID when it is not. Validate reads GetCode, then uses IgnoreBlankValue for
' blank codes and CaseInsensitive for the rest. Subclasses can override both.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace Validation.Account
    Public MustInherit Class BaseYesNoValidator(Of T As {AccountBaseDTO})
        Inherits SEDTOValidator(Of T)

        Default Public MustOverride ReadOnly Property GetCode(account As T) As String

        Public MustOverride ReadOnly Property MessageID As String

        Protected Overrides Function Validate(objectToValidate As T) As Boolean
            ' Nothing always passes. An empty or whitespace string fails only when
            ' IgnoreBlankValue is overridden to False.
            If String.IsNullOrWhiteSpace(GetCode(objectToValidate)) Then
                If Not IgnoreBlankValue AndAlso GetCode(objectToValidate) IsNot Nothing Then
                    Me.AddMessage(MessageID)
                    Return False
                Else
                    Return True
                End If
            Else
                Dim value As String = GetCode(objectToValidate)
                If Me.CaseInsensitive Then
                    value = UCase(value)
                End If
                ' No trimming is done, so " Y" fails. With CaseInsensitive False, "y" also fails;
                ' with True it becomes "Y" and passes.
                If Not (value = "Y" OrElse value = "N") Then
                    Me.AddMessage(MessageID)
                    Return False
                Else
                    Return True
                End If
            End If
        End Function
        Protected Overridable ReadOnly Property IgnoreBlankValue As Boolean
            Get
                Return True
            End Get

        End Property

        Protected Overridable ReadOnly Property CaseInsensitive As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

End Namespace
