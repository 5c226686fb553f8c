' Applies the inherited yes/no validation to the ReminderLetters field, supplying its value,
' message key and property name.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Validation.Account
Imports Prilelia.IxleVo.Finance.Types.Data

Public Class ReminderLettersValidator
    Inherits MasterBaseYesNoValidator(Of CustomerDTO)

    Public Overrides ReadOnly Default Property GetCode(ByVal customer As CustomerDTO) As String
        Get
            Return customer.ReminderLetters
        End Get
    End Property

    Public Overrides ReadOnly Property MessageID As String
        Get
            Return "ReminderLettersValidatorException.InvalidReminderLetters"
        End Get
    End Property
    ''' <summary>
    ''' Of the yes/no validators shown, only this one overrides CaseInsensitive, so the
    ''' ReminderLetters comparison runs with the base's case-insensitive setting turned on.
    ''' </summary>
    Protected Overrides ReadOnly Property CaseInsensitive As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property PropertiesValidated As List(Of String)
        Get
            Return New String() {"ReminderLetters"}.ToList()
        End Get
    End Property
End Class
