' Binds the Shipper3 field to the shared shipper check. The postfix "3" selects both the property
' name Shipper3 and the message key suffix.
Imports Prilelia.IxleVo.Finance.Types.Data

Public Class ShipperCode3Validator
    Inherits ShipperCodeValidatorBase

    Private _Postfix As String = "3"

    Protected Overrides ReadOnly Property ShipperCode As String
        Get
            Return DirectCast(ObjBeingValidated, CustomerDTO).Shipper3
        End Get
    End Property

    Protected Overrides ReadOnly Property Postfix As String
        Get
            Return _Postfix
        End Get
    End Property
End Class
