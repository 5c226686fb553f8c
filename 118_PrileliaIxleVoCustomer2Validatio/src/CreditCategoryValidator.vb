' Checks a customer's credit category through the injected IValidCreditCategory. Blank or
' whitespace values pass. A non-blank value for which Exists returns false adds a missing-category
' message and fails. The category is set as the message parameter first, so the message can name
' it.
Imports Prilelia.API.Common.Validation
Imports Prilelia.API.Methods.Types
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Prilelia.IxleVo.Common.Validation

Public Class CreditCategoryValidator
    Inherits MasterDTOWarningValidatorBase(Of CustomerDTO)

    Private _PropertiesValidated As List(Of String) = New List(Of String) From {"CreditCategory"}

    ''' <summary>
    ''' Must be set before validating a customer with a non-blank credit category. It is never
    ''' called for blank ones, because AndAlso short-circuits.
    ''' </summary>
    Public Property ValidSLCreditCategory() As IValidCreditCategory
#Region "Implementation"

    Protected Overrides Function InternalValidate(ByVal objectToValidate As CustomerDTO) As Boolean
        MessageParameters = New List(Of String) From {objectToValidate.CreditCategory}

        If Not String.IsNullOrWhiteSpace(objectToValidate.CreditCategory) AndAlso Not ValidSLCreditCategory.Exists(objectToValidate.CreditCategory) Then
            AddMessage("CreditCategoryValidatorException.InvalidCreditCategoryMissing")
            Return False
        End If

        Return True
    End Function

#Region "Properties"
    Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property
#End Region
#End Region
End Class
