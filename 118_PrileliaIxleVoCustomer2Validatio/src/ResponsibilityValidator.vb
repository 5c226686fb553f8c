' Warns when CECenacodeDAO.GetData, called with the fixed first key "018", returns Nothing for a
' customer's Responsibility code. MessageParameters carries the value into any message, and blank
' values pass untouched.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Data

Public Class ResponsibilityValidator
    Inherits MasterDTOWarningValidatorBase(Of CustomerDTO)

    ''' <summary>
    ''' This must be assigned before a non-blank Responsibility is validated.
    ''' </summary>
    Private _CECenacodeDAO As ICECenacodeDAO
    Private _PropertiesValidated As List(Of String) = New String() {"Responsibility"}.ToList()

    Public Property CECenacodeDAO As ICECenacodeDAO
        Get
            Return _CECenacodeDAO
        End Get
        Set(value As ICECenacodeDAO)
            _CECenacodeDAO = value
        End Set
    End Property

    Protected Overrides Function InternalValidate(ByVal objectToValidate As CustomerDTO) As Boolean
        MessageParameters = New String() {objectToValidate.Responsibility}.ToList()
        ' This uses the same call shape as LanguageValidator and PayerReferenceValidator,
        ' differing only in the first key. A change to GetData's signature therefore affects all
        ' three.
        If Not String.IsNullOrWhiteSpace(objectToValidate.Responsibility) AndAlso CECenacodeDAO.GetData("018", objectToValidate.Responsibility) Is Nothing Then
            AddMessage("ResponsibilityValidatorException.InvalidResponsibility")
            Return False
        End If
        Return True
    End Function

    Protected Overrides ReadOnly Property PropertiesValidated As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property
End Class
