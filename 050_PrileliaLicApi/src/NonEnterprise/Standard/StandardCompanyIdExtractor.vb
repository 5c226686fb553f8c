Imports Prilelia.Lic.Api.Common.Service
Imports Prilelia.Licence.Online.Types

Namespace NonEnterprise.Standard
    ''' <summary>
    ''' Extracts the company ID from standard product activations.
    ''' </summary>
    Public Class StandardCompanyIdExtractor
        Implements ICompanyIdExtractor
        ''' <summary>
        ''' Returns if the specific product type activations exists
        ''' </summary>
        Public Function ActivationExists(ByVal act As ActivationDto) As Boolean Implements ICompanyIdExtractor.ActivationExists
            ' Only this edition's activation is checked; act itself must not be Nothing.
            Return (act.StandardActivation IsNot Nothing)
        End Function

        ''' <summary>
        ''' Extract the company ID from the specific product Activations
        ''' </summary>
        Public Function GetCompanyId(ByVal act As ActivationDto) As Integer Implements ICompanyIdExtractor.GetCompanyId
            ' Call only after ActivationExists returns True; a Nothing StandardActivation raises
            ' NullReferenceException here.
            Return act.StandardActivation.CompanyId
        End Function
    End Class
End Namespace
