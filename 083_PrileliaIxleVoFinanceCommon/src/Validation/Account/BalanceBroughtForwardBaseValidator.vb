' Feeds the account's BalanceBroughtForward value, its message key and its property name into the
' yes/no check inherited from MasterBaseYesNoValidator. Subclasses must still supply SystemKey.
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace Validation.Account
    Public MustInherit Class BalanceBroughtForwardBaseValidator(Of TAccount As {AccountBaseDTO})
        Inherits MasterBaseYesNoValidator(Of TAccount)

        Public MustOverride ReadOnly Property SystemKey As String

        ''' <summary>
        ''' The inherited InternalValidate calls this several times per check, so it reads straight
        ''' from the DTO each time.
        ''' </summary>
        Default Public Overrides ReadOnly Property GetCode(account As TAccount) As String
            Get
                Return account.BalanceBroughtForward
            End Get
        End Property

        Public Overrides ReadOnly Property MessageID As String
            Get
                Return "BalanceBroughtForwardValidatorException.InvalidBalanceBroughtForward"
            End Get
        End Property

        Public Overrides ReadOnly Property PropertiesValidated As List(Of String)
            Get
                Return {"BalanceBroughtForward"}.ToList
            End Get
        End Property
    End Class
End Namespace
