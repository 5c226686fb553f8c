' Provides totalling shared by posting validators. CalculateTotals recomputes an item's goods-only
' and gross totals in local and account currency and renumbers its lines, and GetDecimalPlaces
' chooses the currency rounding. The configuration properties supply local decimal places and
' settings used by subclasses.
Imports Prilelia.API.Framework.Validation
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Finance.Types

Namespace Validation.FinancialTransaction.PostDetails
	Public Class CalculateTotalsValidator
		Inherits PrileliaValidatorGroup

		Private _SageConfig As ISageConfiguration
		Private _ProjectConfig As IProjectConfiguration


		Public Property SageConfig() As ISageConfiguration
			Get
				Return _SageConfig
			End Get
			Set(ByVal value As ISageConfiguration)
				_SageConfig = value
			End Set
		End Property

		Public Property ProjectConfig() As IProjectConfiguration
			Get
				Return _ProjectConfig
			End Get
			Set(ByVal value As IProjectConfiguration)
				_ProjectConfig = value
			End Set
		End Property

		Protected Sub CalculateTotals(ByVal transItem As FinancialTransItemDTO)
			With transItem
				Dim DecimalPlaces As Integer = GetDecimalPlaces(transItem)
				' Totals are zeroed first, so calling this twice gives the same result instead of
				' doubling it.
				.ItemTotal = 0
				.CurrencyItemTotal = 0
				.GrossItemTotal = 0
                Dim leLineNumber = 1
				.CurrencyGrossItemTotal = 0

				For Each detail As IFinancialTransDetail In .Details
					'Do not allow na detail to affect the CE Currency
                    If (detail.GoodsVATIndicator = "G" Or detail.GoodsVATIndicator = "R") Then
                        ' Only G and R lines count toward the item totals, while every line counts
                        ' toward the gross totals, e.g. a goods line of 100 and a VAT line of 20
                        ' give ItemTotal 100 and GrossItemTotal 120.
                        .ItemTotal = APIUtils.NewRound(.ItemTotal + detail.LocalValue, SageConfig.LocDp())
                        .CurrencyItemTotal = APIUtils.NewRound(.CurrencyItemTotal + detail.CurrencyValue, DecimalPlaces)
                    End If
					.GrossItemTotal = APIUtils.NewRound(.GrossItemTotal + detail.LocalValue, SageConfig.LocDp())
					.CurrencyGrossItemTotal = APIUtils.NewRound(.CurrencyGrossItemTotal + detail.CurrencyValue, DecimalPlaces)
					' Lines are renumbered from 1, in Details order, on every call.
					detail.LineNumber = leLineNumber
					leLineNumber += 1
				Next

			End With
		End Sub

		''' <summary>
		''' Without a currency conversion, currency amounts round like local ones.
		''' </summary>
		Protected Overridable Function GetDecimalPlaces(ByVal transItem As FinancialTransItemDTO) As Integer
			If transItem.AccountBaseCurrConv IsNot Nothing Then
				Return transItem.AccountBaseCurrConv.DecimalPlaces
			Else
				Return SageConfig.LocDp()
			End If
		End Function
	End Class
End Namespace
