' Binds the Shipper1 field to the shared shipper check. The postfix "1" selects both the property
' name Shipper1 and the message key suffix.
Imports Prilelia.IxleVo.Finance.Types.Data

Public Class ShipperCode1Validator
    Inherits ShipperCodeValidatorBase

    Private _Postfix As String = "1"

    Protected Overrides ReadOnly Property ShipperCode As String
        Get
            Return DirectCast(ObjBeingValidated, CustomerDTO).Shipper1
        End Get
    End Property

    Protected Overrides ReadOnly Property Postfix As String
        Get
            Return _Postfix
        End Get
    End Property
End Class
