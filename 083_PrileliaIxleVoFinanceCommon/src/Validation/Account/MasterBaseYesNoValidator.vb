' Yes/no check for master-record validators. The subclass's GetCode picks a field from the account
' DTO, InternalValidate accepts only Y or N, and failures add the subclass's MessageID.
' IgnoreBlankValue and CaseInsensitive tune the check, and PropertiesValidated exposes the covered
' property names through IMasterDTOValidator.
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace Validation.Account
    Public MustInherit Class MasterBaseYesNoValidator(Of T As {AccountBaseDTO})

        Inherits SEDTOValidatorBase(Of T)
        Implements IMasterDTOValidator

        Default Public MustOverride ReadOnly Property GetCode(account As T) As String

        Public MustOverride ReadOnly Property MessageID As String

        Protected Overrides Function InternalValidate(objectToValidate As T) As Boolean
            ' A Nothing code always passes. An empty or whitespace string fails only if a subclass
            ' sets IgnoreBlankValue to False.
            If String.IsNullOrWhiteSpace(GetCode(objectToValidate)) Then
                If Not IgnoreBlankValue AndAlso GetCode(objectToValidate) IsNot Nothing Then
                    Me.AddMessage(MessageID)
                    Return False
                Else
                    Return True
                End If
            Else
                Dim value As String = GetCode(objectToValidate)
                If CaseInsensitive Then
                    value = UCase(value)
                End If
                ' The comparison is exact after the optional upper-casing, so "Yes" and "N " both
                ' fail.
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
        ''' <summary>
        ''' Each subclass lists the property names it checks, for example BalanceBroughtForward.
        ''' </summary>
        Public MustOverride ReadOnly Property PropertiesValidated As List(Of String) Implements IMasterDTOValidator.PropertiesValidated
    End Class
End Namespace
