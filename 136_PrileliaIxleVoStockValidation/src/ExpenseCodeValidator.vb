''' <summary>
''' ExpenseCodeOnlyValidator fixes the shared ExpRevCodeOnlyValidator check to ExpenseOnly, and
''' StockExpenseCodeOnlyValidator applies it to StockDTO. ExpenseCodeValidator first checks the
''' PR_INSTAL setting. When that setting is false, any non-blank ExpRevCode fails with
''' ExpenseCodeNotAllowed. When it is true, a Nothing code is replaced by the STPREXPCOD setting and
''' is not checked further. A non-blank code goes through the base length and lookup checks, while a
''' whitespace-only code passes unchanged. PropertiesValidated builds a new one-item list for
''' ExpRevCode on each call.
''' </summary>
Public Class ExpenseCodeValidator
	Inherits ExpenseCodeOnlyValidator(Of Prilelia.IxleVo.Distribution.Types.ST.StockDTO)
	Implements Prilelia.IxleVo.Common.Validation.IMasterDTOValidator

	Protected Overrides Function InternalValidate(busObject As Prilelia.IxleVo.Distribution.Types.ST.StockDTO) As Boolean

		MessageParameters = New List(Of String)({busObject.ExpRevCode})

		If Not Me.SageConfig.GetBool("PR_INSTAL") Then
			' Not Purchase Requisitions - so should be blank
			If Not IsNothing(busObject.ExpRevCode) AndAlso Not String.IsNullOrWhiteSpace(busObject.ExpRevCode) Then
				AddMessage("ExpenseCodeNotAllowed")

				Return False
			End If
		Else

			' Purchase Requisitions installed
			Dim ok As Boolean = True
			If IsNothing(busObject.ExpRevCode) Then
				' If null then set to default value
				busObject.ExpRevCode = Me.SageConfig.GetString("STPREXPCOD")

			ElseIf Not String.IsNullOrWhiteSpace(busObject.ExpRevCode) Then
				' if there is a value apply base validation.
				ok = MyBase.InternalValidate(busObject)

			End If
			Return ok

		End If
		Return True
	End Function

	Protected ReadOnly Property PropertiesValidated As List(Of String) Implements Prilelia.IxleVo.Common.Validation.IMasterDTOValidator.PropertiesValidated
		Get
			Return New String() _
	{"ExpRevCode"}.ToList
		End Get
	End Property
End Class

Public Class StockExpenseCodeOnlyValidator
	Inherits ExpenseCodeOnlyValidator(Of Prilelia.IxleVo.Distribution.Types.ST.StockDTO)

End Class

Public Class ExpenseCodeOnlyValidator(Of T As DTO.Base.BusinessDTO)
	Inherits ExpRevCodeOnlyValidator(Of T)


	Protected Overrides ReadOnly Property ExpenseOrRevCode As ExpenseOrRevCodeEnum
		Get
			Return ExpenseOrRevCodeEnum.ExpenseOnly
		End Get
	End Property
End Class
