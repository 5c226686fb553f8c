' Shared warning check for shipper fields: a subclass supplies the code to test and a postfix, and
' InternalValidate asks PLSupplierDAO whether that code exists. The postfix is appended to both
' the message key and the property name. For example, postfix "2" reports
' ShipperCodeValidatorException.InvalidShipperCode2 against Shipper2.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Data.PL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.Data

Public MustInherit Class ShipperCodeValidatorBase
    Inherits MasterDTOWarningValidatorBase(Of CustomerDTO)

    Private _PLSupplierDAO As ISupplierDAO

    ''' <summary>
    ''' The subclasses read this from ObjBeingValidated, not from the objectToValidate argument. The
    ''' check therefore relies on that base property referring to the same DTO being validated.
    ''' </summary>
    Protected MustOverride ReadOnly Property ShipperCode As String
    Protected MustOverride ReadOnly Property Postfix As String

    Public Property PLSupplierDAO As ISupplierDAO
        Get
            Return _PLSupplierDAO
        End Get
        Set(value As ISupplierDAO)
            _PLSupplierDAO = value
        End Set
    End Property

    Protected Overrides Function InternalValidate(ByVal objectToValidate As CustomerDTO) As Boolean
        MessageParameters = New String() {ShipperCode}.ToList()
        If Not String.IsNullOrWhiteSpace(ShipperCode) AndAlso Not PLSupplierDAO.Exists(ShipperCode) Then
            AddMessage("ShipperCodeValidatorException.InvalidShipperCode" & Postfix)
            Return False
        End If

        Return True
    End Function

    Protected Overrides ReadOnly Property PropertiesValidated As List(Of String)
        Get
            Return New String() {"Shipper" & Postfix}.ToList()
        End Get
    End Property
End Class
