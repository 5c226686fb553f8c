' Recalculates a financial transaction item's totals and VAT while its details are validated for
' posting. ValidateGroup gives the VAT allocation service the item's currency conversion and
' ledger, totals the lines, and builds a rounded VAT summary from the goods lines. For
' gross-method items, AddVATLines apportions VAT by code and fills in VAT detail lines through
' AddVATLineToList. The lines are then renumbered and the totals recalculated. For other items,
' VATTotal is summed from the existing VAT lines. The errors collection passed to ValidateGroup is
' kept in a field, so nominal code failures found while adding lines are reported into it.
Imports Prilelia.API.Framework.Validation
Imports Prilelia.IxleVo.Finance.Common.Validation.GL
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Finance.Types
Imports Spring.Validation
Imports VATItemDTO = Prilelia.IxleVo.Finance.Types.VATItemDTO

Namespace Validation.FinancialTransaction.PostDetails
	Public Class CalculateTotalsAndVAT
		Inherits CalculateTotalsValidator

		''' <summary>
		''' Does the rounding, apportioning and non-recoverable VAT work. ValidateGroup sets its
		''' conversion and ledger on each call, so it carries per-item state.
		''' </summary>
		Private _VATAllocationService As IVATAllocationService
		Private _GLCodeValidator As IGLCodeValidator

		''' <summary>
		''' Assigned at the start of ValidateGroup and read by AddVATLineToList, so AddVATLines
		''' relies on it being set first.
		''' </summary>
		Private _errors As IValidationErrors

		Public Property VATAllocationService() As IVATAllocationService
			Get
				Return _VATAllocationService
			End Get
			Set(ByVal value As IVATAllocationService)
				_VATAllocationService = value
			End Set
		End Property

		Public Property GLCodeValidator() As IGLCodeValidator
			Get
				Return _GLCodeValidator
			End Get
			Set(ByVal value As IGLCodeValidator)
				_GLCodeValidator = value
			End Set
		End Property

		Protected Overrides Function ValidateGroup(ByVal contextParams As System.Collections.IDictionary, ByVal errors As Spring.Validation.IValidationErrors, ByVal validationContext As Object) As Boolean
			Dim transItem As FinancialTransItemDTO = validationContext

			With transItem
                _errors = errors

                ' Set before any service call below, so rounding and apportioning use this item's
                ' currency and ledger rather than those left from an earlier item.
                VATAllocationService.AccountBaseCurrConv = transItem.AccountBaseCurrConv
                VATAllocationService.ModuleLedger = transItem.Batch.ModuleLedger

                ' A hook for subclasses; this class always totals the lines before the VAT summary
                ' is built.
                If ResetTotals() Then
                    CalculateTotals(transItem)
                End If

                CreateVATSummaryList(transItem)

                ' Only the gross method generates VAT lines; other methods expect VAT to be
                ' present already as detail lines marked V.
                If .VATMethod = FinancialTransVATMethodEnum.Gross Then
                    ' False means a VAT line's nominal code failed validation; the error is
                    ' already in errors, and nothing is renumbered or retotalled.
                    If AddVATLines(transItem) Then


                        Dim itemNumber As Integer = 1
                        For Each detail As IFinancialTransDetail In .Details
                            Dim lineDetail = detail
                            ' Non-recoverable VAT is summed from the line's VAT rows only when the
                            ' line had none yet; an existing value is kept. The flag stays set for
                            ' the whole loop, so the first row starts from zero and each later row
                            ' adds on, e.g. rows of 1.50 and 0.25 give 1.75.
                            Dim nonRecVATFound = False
                            lineDetail.LineNumber = itemNumber
                            If lineDetail.CurrNonRecoverableVat Is Nothing Then
                                nonRecVATFound = True
                            End If
                            itemNumber += 1

                            For Each detailVatRow In detail.VATData
                                If nonRecVATFound Then
                                    ' The currency amount rounds to the account currency's places;
                                    ' the local amount rounds to the local places.
                                    lineDetail.CurrNonRecoverableVat = APIUtils.NewRound(lineDetail.CurrNonRecoverableVat.GetValueOrDefault() + detailVatRow.CurrNonRecVAT, transItem.AccountBaseCurrConv.DecimalPlaces)
                                    lineDetail.LocalNonRecoverableVAT = APIUtils.NewRound(lineDetail.LocalNonRecoverableVAT.GetValueOrDefault() _
                                                                         + detailVatRow.LocalNonRecVAT, SageConfig.LocDp)
                                End If
                            Next

                        Next
                        ' Run again so the totals and line numbers match the details as they stand
                        ' after AddVATLines.
                        CalculateTotals(transItem)

                        Return True
                    Else
                        Return False
                    End If

                Else
                    ' Rebuilt from zero: lines marked V of 12 and 8 give a VATTotal of 20, and all
                    ' other lines are ignored.
                    .VATTotal = 0
                    For Each detail As IFinancialTransDetail In .Details

                        If detail.GoodsVATIndicator = "V" Then
                            .VATTotal = .VATTotal + detail.TransactionValue
                        End If
                    Next

                End If

				Return True

			End With
		End Function


		''' <summary>
		''' Subclasses can return False to keep existing totals; ValidateGroup still recalculates
		''' them after adding VAT lines.
		''' </summary>
		Protected Overridable Function ResetTotals() As Boolean
			Return True
		End Function

		Private Sub CreateVATSummaryList(ByVal transItem As IFinancialTransItem)

			With transItem
				' Replaced on each call, so repeated validation does not pile up summary entries.
				.VATSummaryList = New ListVatItemsByVatCode

                ' Only goods lines (indicator G or blank) feed the summary; V lines and R lines do
                ' not. Clones are added rather than the details' own VAT rows.
                Dim vatListPerDetail = From detail In .Details Where detail.GoodsVATIndicator Is Nothing Or detail.GoodsVATIndicator = "G" Select detail.VATData

                For Each vatList In vatListPerDetail

                    For Each vatItem In vatList
                        .VATSummaryList.Add(DirectCast(vatItem.Clone(), VATItemDTO))
                    Next
                Next
				For Each vatItem In .VATSummaryList
                    VATAllocationService.RoundVATItem(vatItem)
                Next

            End With

        End Sub

        Protected Function AddVATLines(ByVal transItem As IFinancialTransItem) As Boolean

            With transItem

                ' Rounded again, including non-recoverable amounts, before apportioning.
                For Each vatItem In transItem.VATSummaryList
                    VATAllocationService.RoundVATItem(vatItem)
                    VATAllocationService.RoundCurrNonRecVAT(vatItem)
                Next

                ' Detail VAT rows are rounded too; ValidateGroup later sums their non-recoverable
                ' amounts into each line.
                For Each detail As IFinancialTransDetail In transItem.Details
                    For Each vatItem In detail.VATData
                        VATAllocationService.RoundVATItem(vatItem)
                    Next
                Next

                'Set the allocate to zero rate
                VATAllocationService.AllocateToZeroRated = False

                ' A user-entered VAT total is used for apportioning only when the batch calculates
                ' VAT; otherwise only the coded amounts are apportioned.
                If .UserItemVATTotal IsNot Nothing And .Batch.CalculateVAT Then
                    VATAllocationService.ApportionVATCodeTotals(transItem, transItem.UserItemVATTotal)
                Else
                    VATAllocationService.ApportionVATCodeTotals(transItem)
                End If

                For Each debugVatItem In transItem.Details.SelectMany(Function(financialTransDetail) financialTransDetail.VATData, Function(financialTransDetail, vatItem1) vatItem1)
                    debugVatItem.DebugMe()
                Next

                Dim calculateNonRecPerDetail = False

                ' calculateNonRecPerDetail is False here, so the middle test always holds, and
                ' this runs for purchase ledger items whenever DA0370 is set.
                If ProjectConfig.DA0370 And (.Batch.CalculateVAT Or Not calculateNonRecPerDetail) And (.Batch.ModuleLedger = ModuleLedgerEnum.Purchase_Ledger) Then
                    transItem.VATSummaryList.DebugMe()
                    VATAllocationService.CalcNonRecVATByCode(transItem)
                End If
                transItem.VATSummaryList.DebugMe()

                Dim isEuVat As Boolean = False
                Dim isReverseVat As Boolean = False

                ' Register type P sends VAT to a pending account, and C adds an offsetting contra
                ' line. Both need DA0370 and a non-blank VAT register; any other type posts
                ' normally.
                If ProjectConfig.DA0370 And Not String.IsNullOrWhiteSpace(.VatRegister) Then
                    Select Case .RegisterType

                        Case "P"
                            isReverseVat = True

                        Case "C"
                            isEuVat = True

                    End Select
                End If


                ' Summed from the summary's rounded currency amounts, rounding at each step.
                .VATTotal = 0
                For Each vatItem In transItem.VATSummaryList
                    With vatItem
                        transItem.VATTotal = APIUtils.NewRound(transItem.VATTotal + .RoundCurrVatAmount, transItem.AccountBaseCurrConv.DecimalPlaces)

                        Dim nlCode As String


                        ' A blank pending account on the VAT code falls back to the CEPENDVAT
                        ' setting.
                        If isReverseVat Then
                            If String.IsNullOrWhiteSpace(.PendingAccount) Then
                                nlCode = SageConfig.GetString("CEPENDVAT")
                            Else
                                nlCode = .PendingAccount
                            End If
                        Else
                            nlCode = .NominalCode
                        End If

                        If Not AddVATLineToList(transItem, vatItem, nlCode, False) Then
                            Return False
                        End If

                        ' EU VAT nets to nothing. For 20.00 VAT, a line of 20.00 goes to the VAT
                        ' code's account and -20.00 goes to the contra account (or to CECONTVAT if
                        ' that is blank), while VATTotal rises to 20.00 and then returns to 0.00.
                        If isEuVat Then
                            If String.IsNullOrWhiteSpace(vatItem.ContraAccount) Then
                                nlCode = SageConfig.GetString("CECONTVAT")
                            Else
                                nlCode = vatItem.ContraAccount
                            End If

                            transItem.VATTotal = APIUtils.NewRound(transItem.VATTotal - .RoundCurrVatAmount, transItem.AccountBaseCurrConv.DecimalPlaces)

                            If Not AddVATLineToList(transItem, vatItem, nlCode, True) Then
                                Return False
                            End If

                        End If

                    End With
                Next

            End With

            Return True

        End Function

		Private Function AddVATLineToList(ByVal transItem As IFinancialTransItem, ByVal vatItem As VATItemDTO, ByVal nlCode As String, ByVal reverseSign As Boolean) As Boolean
			' A code with no rounded VAT in either currency produces no line, and this still
			' counts as success.
			If vatItem.RoundCurrVatAmount = 0 And vatItem.RoundLocalVatAmount = 0 Then Return True

			Dim VATDetail As IFinancialTransDetail = transItem.CreateDetail()

			With VATDetail
				'validate the nlcode
				If SageConfig.GetBool("NL_INSTAL") Then
					Dim lbAllowShortCodes As Boolean = GLCodeValidator.AllowShortCodes
					.NominalCode = nlCode
					GLCodeValidator.AllowShortCodes = False
					If Not GLCodeValidator.Validate(VATDetail, _errors) Then
						GLCodeValidator.AllowShortCodes = lbAllowShortCodes
						Return False
					End If
					GLCodeValidator.AllowShortCodes = lbAllowShortCodes
				Else
					.NominalCode = "VAT"
				End If

				.Description = Nothing
				.ProjectCode = Nothing
				.ExpRevCode = Nothing
				.VATCode = vatItem.VatCode
				.GoodsVATIndicator = "V"

				' reverseSign negates every amount; it is used for the EU contra line.
				If reverseSign Then
					.LocalValue = -vatItem.RoundLocalVatAmount
					.CurrencyValue = -vatItem.RoundCurrVatAmount
					.TransactionValue = -vatItem.RoundCurrVatAmount
					.LocalNonRecoverableVAT = -vatItem.LocalNonRecVAT
					.CurrNonRecoverableVat = -vatItem.CurrNonRecVAT
				Else
					.LocalValue = vatItem.RoundLocalVatAmount
					.CurrencyValue = vatItem.RoundCurrVatAmount
					.TransactionValue = vatItem.RoundCurrVatAmount
					.LocalNonRecoverableVAT = vatItem.LocalNonRecVAT
					.CurrNonRecoverableVat = vatItem.CurrNonRecVAT
				End If


				If SageConfig.GetBool("NL_INSTAL") Then
					.NominalCode = nlCode
				End If
				.VATPercentage = vatItem.PercentageUsed
			End With
			Return True
		End Function
	End Class

End Namespace
