' Supplies the DTOValidatorGroup base with the five price list detail validators, each set through
' a property, as a new list built on every read.
Imports Prilelia.API.Common.Validation

Namespace Validation.PriceListDetail

    Public Class PriceListDetailValidatorGroup
        Inherits DTOValidatorGroup

        Property CustomerValidator As IDTOValidator

        Property DateValidator As IDTOValidator

        Property ProductCodeValidator As IDTOValidator

        Property UnitValidator As IDTOValidator

        Property VATValidator As IDTOValidator

		Protected Overrides ReadOnly Property Validators As System.Collections.Generic.List(Of IDTOValidator)
			Get
                ' ProductCodeValidator is listed ahead of UnitValidator and sets the detail's Unit
                ' from the matching stock or service record.
                Return { _
                CustomerValidator, _
                DateValidator, _
                ProductCodeValidator, _
                UnitValidator, _
                VATValidator}.ToList
            End Get
        End Property
    End Class
End Namespace
