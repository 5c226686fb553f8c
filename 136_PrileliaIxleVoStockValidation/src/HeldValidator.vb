''' <summary>
''' This Validator checks the Master File Held Property.
''' </summary>
Public Class HeldValidator
	Inherits Prilelia.IxleVo.Common.Validation.MasterDTOValidatorBase(Of Prilelia.IxleVo.Distribution.Types.ST.StockDTO)

	''' <summary>
	''' Blank, null, Y or N pass, with trailing spaces ignored.
	''' </summary>
	Protected Overrides Function InternalValidate(objectToValidate As Types.ST.StockDTO) As Boolean

		' The Held property has been introduced in Sage 7, so the field is 
		' invisible to users running Sage versions before 7.
		' Such users could edit the field via WCF.
		' But they would get an error if they tried to save it).
		' To allow for that, this code is checking for Sage version before 7,
		' and if the user is running an older version, the code ignores
		' invalid data.
		' 
		' The SaveAction will also complain if a user running an old 
		' version tries to save the Held field, so if the user really 
		' wants to edit it, they should upgrade to Sage 7 or later.

		If Me.SageConfig.Sage500Version <= 6 Then
			' Version 6 and below skip the check entirely, so a bad Held value is not reported
			' here.
			Return True
		End If

		' Check the value for a valid Held (only valid values are Y or N)
		With objectToValidate
			' Both comparisons trim, so "N " passes, but the comparison is case-sensitive, so
			' "n" fails.
			If Not String.IsNullOrWhiteSpace(.Held) AndAlso (.Held.TrimEnd <> "Y" AndAlso .Held.TrimEnd <> "N") Then
				' Invalid Held
				AddMessage("CommonValidatorException.InvalidHeld")
				Return False
			End If
		End With

		Return True

	End Function

	Private _PropertiesValidated As List(Of String) = New String() _
			{"Held"}.ToList

	Protected Overrides ReadOnly Property PropertiesValidated() As System.Collections.Generic.List(Of String)
		Get
			Return _PropertiesValidated
		End Get
	End Property
End Class
