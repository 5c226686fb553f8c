' Checks a customer's carrier code against lookup data from CECenacodeDAO. A blank or whitespace
' carrier passes without a lookup. Otherwise, a Nothing result from GetData fails validation with
' an invalid-carrier message that carries the carrier value as its parameter.
Imports Prilelia.API.Common.Validation
Imports Prilelia.API.Methods.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Prilelia.IxleVo.Common.Validation

Public Class CarrierValidator
    Inherits MasterDTOWarningValidatorBase(Of CustomerDTO)

    Private _PropertiesValidated As List(Of String) = New List(Of String) From {"Carrier"}

    ''' <summary>
    ''' Must be assigned before validating any customer with a non-blank carrier, because the lookup
    ''' dereferences it.
    ''' </summary>
    Public Property CECenacodeDAO() As ICECenacodeDAO
#Region "Implementation"

    Protected Overrides Function InternalValidate(ByVal objectToValidate As CustomerDTO) As Boolean
        MessageParameters = New List(Of String) From {objectToValidate.Carrier}

        If Not String.IsNullOrWhiteSpace(objectToValidate.Carrier) AndAlso CECenacodeDAO.GetData("003", objectToValidate.Carrier) Is Nothing Then
            AddMessage("CarrierValidatorException.InvalidCarrier")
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
