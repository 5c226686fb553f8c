' Reports the licence product code for the cost of sale codes API.
#If NET45 Then
#End If
Public Class CostOfSaleCodesLicence
    Inherits Prilelia.API.Framework.Licence.LicenceService

    ''' <summary>
    ''' Returns ProductCode, so both codes stay equal.
    ''' </summary>
    Public Overrides ReadOnly Property EnterpriseProductCode As String
        Get
            Return ProductCode
        End Get
    End Property

    Public Overrides ReadOnly Property ProductCode As String
        Get
            Return "CostOfSaleCodesAPI"
        End Get
    End Property
End Class
