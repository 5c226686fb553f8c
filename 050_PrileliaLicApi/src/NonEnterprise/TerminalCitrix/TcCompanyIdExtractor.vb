Imports Prilelia.Lic.Api.Common.Service
Imports Prilelia.Licence.Online.Types

Namespace NonEnterprise.TerminalCitrix
    ''' <summary>
    ''' Extracts the company ID from terminal / Citrix product activations.
    ''' </summary>
    Public Class TcCompanyIdExtractor
        Implements ICompanyIdExtractor
        ''' <summary>
        ''' Returns if the specific product type activations exists
        ''' </summary>
        Public Function ActivationExists(ByVal act As ActivationDto) As Boolean Implements ICompanyIdExtractor.ActivationExists
            ' Only the terminal/Citrix activation is checked; act itself must not be Nothing.
            Return (act.TerminalCitrixActivation IsNot Nothing)
        End Function

        ''' <summary>
        ''' Extract the company ID from the specific product Activations
        ''' </summary>
        Public Function GetCompanyId(ByVal act As ActivationDto) As Integer Implements ICompanyIdExtractor.GetCompanyId
            ' Call only after ActivationExists returns True; a Nothing TerminalCitrixActivation
            ' raises NullReferenceException instead of giving a default ID.
            Return act.TerminalCitrixActivation.CompanyId
        End Function
    End Class
End Namespace
