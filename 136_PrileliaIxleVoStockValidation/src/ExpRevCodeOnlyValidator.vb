''' <summary>
''' Checks a PR expense or revenue code on any DTO implementing IExpRevCode. It first checks the
''' length against the configured code structures, then existence and kind via PRExpRevDAO.
''' </summary>
Public MustInherit Class ExpRevCodeOnlyValidator(Of T As DTO.Base.BusinessDTO)
	Inherits Prilelia.IxleVo.Common.Validation.SEDTOValidatorBase(Of T)

	Public Property CodeStructureProvider As Prilelia.IxleVo.Finance.Common.ICodeStructureProvider
	Public Property PRExpRevDAO As Prilelia.IxleVo.Finance.Common.Data.PR.IPRExpRevDAO

	Protected PrExpStruct As Prilelia.IxleVo.Finance.Common.StructuredCode
	Protected PrRevStruct As Prilelia.IxleVo.Finance.Common.StructuredCode

	Protected MustOverride ReadOnly Property ExpenseOrRevCode() As ExpenseOrRevCodeEnum
	Public Property AllowDetailOnly As Boolean = True

	Protected Overrides Function InternalValidate(busObject As T) As Boolean

		Dim expRevCode = TryCast(busObject, Prilelia.IxleVo.Finance.Types.PR.IExpRevCode)
		If expRevCode Is Nothing Then
			' Using a DTO of the wrong type is a setup error, so this throws instead of adding
			' a message.
			Throw New Exception("Attempt to use ExpRevCodeOnlyValidator")
		End If

		If expRevCode.ExpRevCode Is Nothing Then
			AddMessage("ExpenseCodeMissing")
			Return False
		End If

		' For this validator, no parameters required, but needs array of length 1, else CodeMessagesList() throws an error
		MessageParameters = New List(Of String)({expRevCode.ExpRevCode})
		' Trims the DTO's own value, so the lookup and the save both use the trimmed code.
		expRevCode.ExpRevCode = expRevCode.ExpRevCode.TrimEnd

		' There is no check for digit for expense code, so just check length
		Dim testCodeLength As Integer = expRevCode.ExpRevCode.Length

		' Which mask can the code be tested against?
		Dim maskOK As Boolean = False
		PrExpStruct = CodeStructureProvider.GetPRExpenseCode
		PrRevStruct = CodeStructureProvider.GetPRRevenueCode

		' The code passes if its length matches any structure the mode allows. For example,
		' with ExpenseOnly and an expense code length of 6, only 6-character codes pass.
		If ExpenseOrRevCode <> ExpenseOrRevCodeEnum.RevenueOnly AndAlso testCodeLength = PrExpStruct.CodeLength Then

			maskOK = True

		End If

		If ExpenseOrRevCode <> ExpenseOrRevCodeEnum.ExpenseOnly AndAlso testCodeLength = PrRevStruct.CodeLength Then

			maskOK = True

		End If

		If Not maskOK Then

			AddMessage("ExpenseCodeBadLength")
			Return False

		End If


		' Keeps the found record, or Nothing, on the DTO.
		expRevCode.PRExpRevDTO = Me.PRExpRevDAO.GetData(expRevCode.ExpRevCode)

		If IsNothing(expRevCode.PRExpRevDTO) Then
			' The Stock Expense Code was not found on the GLHEADS Database table (which represents the Sage Purchase Requisitions Expense Table)
			AddMessage("ExpenseCodeNotFound")
			Return False
		ElseIf expRevCode.PRExpRevDTO.ExpRevInd = "R" And ExpenseOrRevCode = ExpenseOrRevCodeEnum.ExpenseOnly Then
			' We are expecting to validate an Expense Code but The Stock Expense Code was on the GLHEADS Database table but is a Revenue Code and Not an Expense Code.
			AddMessage("RevenueCodeNotAllowed")
			Return False
		ElseIf expRevCode.PRExpRevDTO.ExpRevInd = "E" And ExpenseOrRevCode = ExpenseOrRevCodeEnum.RevenueOnly Then
			' We are expecting to validate a Revenue Code but The Stock Expense Code was on the GLHEADS Database table but is an Expense Code and Not a Revenue Code.
			AddMessage("ExpenseCodeNotAllowed")
			Return False
		End If

		' Otherwise all OK
		Return True

	End Function
End Class
