' Fills in a default for PartialReleaseOfOrders and then defers to the inherited yes/no
' validation. Because the default is set first, it is the default itself that gets validated.
' Existing customers are checked as they stand.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Validation.Account
Imports Prilelia.IxleVo.Finance.Types.Data

Public Class PartialReleaseOrderValidator
    Inherits MasterBaseYesNoValidator(Of CustomerDTO)

    Protected Overrides Function InternalValidate(objectToValidate As CustomerDTO) As Boolean
        ' This writes back to the DTO passed in. After validation, the caller sees
        ' PartialReleaseOfOrders = "N" on a new customer that had no value.
        If objectToValidate.IsNew AndAlso objectToValidate.PartialReleaseOfOrders Is Nothing Then
            objectToValidate.PartialReleaseOfOrders = "N"
        End If

        Return MyBase.InternalValidate(objectToValidate)
    End Function
    Public Overrides ReadOnly Default Property GetCode(ByVal customer As CustomerDTO) As String
        Get
            Return customer.PartialReleaseOfOrders
        End Get
    End Property

    Public Overrides ReadOnly Property MessageID As String
        Get
            Return "PartialReleaseOrderValidatorException.InvalidPartialReleaseOrder"
        End Get
    End Property

    ''' <summary>
    ''' This is False here, so a blank value is not treated as one to ignore. Most of the other
    ''' yes/no validators shown leave this setting alone.
    ''' </summary>
    Protected Overrides ReadOnly Property IgnoreBlankValue As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property PropertiesValidated As List(Of String)
        Get
            Return New String() {"PartialReleaseOfOrders"}.ToList()
        End Get
    End Property
End Class
