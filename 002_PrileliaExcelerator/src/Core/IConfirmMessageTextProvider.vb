' Supplies the title and message text for a confirmation, each taking the company as input.
Namespace Prilelia.Excelerator.Core
Public Interface IConfirmMessageTextProvider

    Function GetTitle(company As String) As String
    Function GetMessage(company As String) As String

End Interface



End Namespace
