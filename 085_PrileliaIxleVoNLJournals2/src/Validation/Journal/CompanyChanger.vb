' Switches the active company through the connection provider when the journal names one. A blank
' or whitespace company leaves the connection unchanged, and the validation always passes.
Imports Prilelia.API.Common
Imports Prilelia.IxleVo.Finance.Types.GL


Namespace Validation.Journal
Public Class CompanyChanger
    Inherits JournalValidator
    Public Property ChangeConnectionProvider As API.Types.Interfaces.IChangeConnectionProvider
    Protected Overrides Function InternalValidate(nlJournal As NLJournalDTO) As Boolean
        Dim company As String = nlJournal.Company
        If Not String.IsNullOrWhiteSpace(company) Then
            ChangeConnectionProvider.ChangeCompany(company)
        End If

        Return True
    End Function
End Class
End Namespace
