Imports Prilelia.API.Types.MetaData
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Types.Interfaces

Namespace Validation.FinancialTransaction.Item
    ''' <summary>
    ''' Validates the properties of a business DTO that must be a financial transaction item, and
    ''' widens the address field lengths in the metadata before validation starts.
    ''' </summary>
    Public Class ItemPropertyValidatorNew : Inherits DTOPropertyValidatorBase(Of Prilelia.DTO.Base.BusinessDTO)

#Region "   Public Properties   "

        ''' <summary>
        ''' Must be set before validation begins, since BeforeStartValidation reads it directly and
        ''' a missing value would throw.
        ''' </summary>
        Public Property SageConfig As ISageConfiguration

        Public Overrides ReadOnly Property IsCritical As Boolean
            Get
                Return True
            End Get
        End Property

#End Region

#Region "   Internal Methods    "

        Protected Overrides Sub BeforeStartValidation(metaDataDefinition As Prilelia.API.Types.MetaData.MetaDataDefinition)
            ' Version is parsed to Double and then rounded to Int32, so 7.2 becomes 7 and
            ' qualifies, and 6.6 rounds up to 7 and also qualifies; Sage 1000 qualifies at any
            ' version.
            If Convert.ToInt32(Convert.ToDouble(SageConfig.Version)) >= 7 OrElse SageConfig.IsSage1000 Then
                For Each addresField In From f In metaDataDefinition
                                        Where f.Name = "Address1" OrElse f.Name = "Address2" OrElse f.Name = "Address3" OrElse f.Name = "Address4"

                    ' Only the four named address fields are changed to 64 characters, and all
                    ' other field lengths stay as defined.
                    addresField.DataLength = 64
                Next
            End If
        End Sub

        Protected Overrides Function InternalValidate(cbDetail As Prilelia.DTO.Base.BusinessDTO) As Boolean
            ' The DTO must implement IFinancialTransItem, or the cast throws.
            Dim lineItem = CType(cbDetail, Prilelia.IxleVo.Finance.Types.Financial.IFinancialTransItem)

            ' Passes the cast item to the base-class property checks.
            Return MyBase.InternalValidate(lineItem)
        End Function

#End Region

    End Class ' ItemPropertyValidatorNew
End Namespace ' Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
