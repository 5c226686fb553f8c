' Binds the Shipper2 field to the shared shipper check. The postfix "2" selects both the property
' name Shipper2 and the message key suffix.
Imports Prilelia.IxleVo.Finance.Types.Data

Public Class ShipperCode2Validator
    Inherits ShipperCodeValidatorBase

    Private _Postfix As String = "2"

    Protected Overrides ReadOnly Property ShipperCode As String
        Get
            Return DirectCast(ObjBeingValidated, CustomerDTO).Shipper2
        End Get
    End Property

    Protected Overrides ReadOnly Property Postfix As String
        Get
            Return _Postfix
        End Get
    End Property
End Class
