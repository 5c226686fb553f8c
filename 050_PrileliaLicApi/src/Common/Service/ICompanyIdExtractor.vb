Imports Prilelia.Licence.Online.Types

Namespace Common.Service
    ''' <summary>
    ''' Implement in order to extract the company ID in the specific way the product is implementing the extraction.
    ''' </summary>
    Public Interface ICompanyIdExtractor
        ''' <summary>
        '''  Returns if the specific product type activations exists
        ''' </summary>
        Function ActivationExists(ByVal act As ActivationDto) As Boolean

        ''' <summary>
        ''' Extract the company ID from the specific product Activations
        ''' </summary>
        Function GetCompanyId(ByVal act As ActivationDto) As Integer
    End Interface
End Namespace
