Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Spring.Core

Namespace Validation.FinancialTransaction.Detail

    ''' <summary>
    ''' Shared rounding helpers for VAT detail validators. Rounding applies only when the DA0370
    ''' project flag is on and CEVATROUND is TRANSACTION or BASE.
    ''' </summary>
    Public MustInherit Class VATValidatorBaseNew
        Inherits DetailValidatorNew

#Region " Generic DA0370 Rounding Methods "

        ''' <summary>
        ''' Checks each VATItem on the transaction to see if round is required.
        ''' </summary>
        ''' <param name="financialTransDetail"></param>
        ''' <returns>True if rounding is required, False if no rounding</returns>
        ''' <remarks>For generic DA0370 round.</remarks>
        Protected Function DoDA0370Round(ByVal financialTransDetail As IFinancialTransDetail) As Boolean

            'financialTransDetail.VATData contains a VATItemDTO for each component
            Dim roundNeeded = True

            ' Rounding is needed only if every component has a round rule, and one blank rule
            ' turns it off. With no components in VATData the result stays True.
            For Each itemDTO As VATItemDTO In financialTransDetail.VATData
                If (Not DoDA0370Round(itemDTO.RoundRule)) Then
                    'Rounding not required for this component
                    roundNeeded = False
                End If


            Next

            Return roundNeeded
        End Function


        ''' <summary>
        ''' Checks the VATItem to see if round is required.
        ''' </summary>
        ''' <returns>True if rounding is required, False if no rounding</returns>
        ''' <remarks>For generic DA0370 round.</remarks>
        Protected Function DoDA0370Round(ByVal roundRule As String) As Boolean

            ' If the DA0370 flag is off, or CEVATROUND has any value other than TRANSACTION or
            ' BASE, there is no rounding whatever the rule says.
            If (ProjectConfig.DA0370 = True) Then
                If (SageConfig.GetString("CEVATROUND") = "TRANSACTION" OrElse
                    SageConfig.GetString("CEVATROUND") = "BASE") Then
                    Return Not String.IsNullOrWhiteSpace(roundRule)
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Calculation of rounded currency and rounded local amounts
        ''' </summary>
        ''' <param name="currAmount">Non Rounded Currency Amount</param>
        ''' <param name="currRndAmount">(Return) Rounded Currency Amount</param>
        ''' <param name="localRndAmount">(Return) Rounded Local Amount</param>
        ''' <param name="financialTransDetail">Current trans detail</param>
        ''' <remarks>For generic DA0370 round.</remarks>
        Protected Sub DA0370RoundCurrLocal(ByVal currAmount As Double,
                                           ByRef currRndAmount As Double, ByRef localRndAmount As Double,
                                           ByVal financialTransDetail As IFinancialTransDetail)
            Dim financialTransItem As IFinancialTransItem = financialTransDetail.ItemDTO

            ' Check if using transaction or base rounding
            Dim isBaseRounding As Boolean = (SageConfig.GetString("CEVATROUND") = "BASE")
            ' Get un-rounded back into base currency
            Dim unRoundedCurrAmount As Double
            ' In BASE mode the amount is divided by the exchange rate first, so the step is
            ' applied in base currency. Abs drops the sign, and DA0370Round restores it from the
            ' component's CurrVATAmount.
            If (isBaseRounding) Then
                ' A zero ExchangeRate does not throw here; Double division gives Infinity or NaN.
                unRoundedCurrAmount = System.Math.Abs(currAmount / financialTransItem.AccountBaseCurrConv.ExchangeRate)
            Else
                unRoundedCurrAmount = System.Math.Abs(currAmount)
            End If

            ' Calc round amount in base currency
            Dim roundedAmount As Double = DA0370Round(unRoundedCurrAmount, financialTransDetail)

            ' Get rounded back to transaction or base currency
            Dim roundedCurrAmount As Double
            ' Example for BASE mode, rate 1.2, unit 0.01, round to nearest: 12.34 / 1.2 is about
            ' 10.2833, which rounds to 10.28 local. Then 10.28 * 1.2 = 12.336 gives 12.34 in
            ' currency.
            If (isBaseRounding) Then
                roundedCurrAmount = roundedAmount * financialTransItem.AccountBaseCurrConv.ExchangeRate
                currRndAmount = APIUtils.NewRound(roundedCurrAmount, financialTransItem.AccountBaseCurrConv.DecimalPlaces)
                localRndAmount = APIUtils.NewRound(roundedAmount, SageConfig.LocDp)
            Else
                ' In TRANSACTION mode the currency amount is rounded first and local is derived
                ' from it. With the same figures 12.34 stays 12.34, and local is 12.34 / 1.2,
                ' about 10.28.
                roundedCurrAmount = roundedAmount
                currRndAmount = APIUtils.NewRound(roundedCurrAmount, financialTransItem.AccountBaseCurrConv.DecimalPlaces)
                Dim roundedLocalAmount As Double = roundedAmount / financialTransItem.AccountBaseCurrConv.ExchangeRate
                localRndAmount = APIUtils.NewRound(roundedLocalAmount, SageConfig.LocDp)
            End If
        End Sub

        ''' <summary>
        ''' Calculation of rounded currency amount based on EXISTING rounded local amount
        ''' </summary>
        ''' <param name="currAmount">Non Rounded Currency Amount</param>
        ''' <param name="financialTransDetail">Current trans detail with existing LocalVATAmount</param>
        ''' <returns>Rounded currency amount</returns>
        ''' <remarks>For generic DA0370 round.</remarks>
        Protected Function DA0370RoundCurr(ByVal currAmount As Double,
                                           ByVal financialTransDetail As IFinancialTransDetail) As Double
            Dim financialTransItem As IFinancialTransItem = financialTransDetail.ItemDTO

            ' Check if using transaction or base rounding
            Dim isBaseRounding As Boolean = (SageConfig.GetString("CEVATROUND") = "BASE")
            ' Get un-rounded back into base currency
            Dim unRoundedCurrAmount As Double
            If (isBaseRounding = True) Then
                unRoundedCurrAmount = System.Math.Abs(currAmount / financialTransItem.AccountBaseCurrConv.ExchangeRate)
            Else
                unRoundedCurrAmount = System.Math.Abs(currAmount)
            End If

            ' Calc round amount in base currency
            Dim roundedAmount As Double = DA0370Round(unRoundedCurrAmount, financialTransDetail)

            ' Get rounded back to transaction or base currency
            Dim roundedCurrAmount As Double
            ' The conversion matches DA0370RoundCurrLocal, but the result is rounded to the
            ' detail's CurrDecPlaces, not the conversion's DecimalPlaces.
            If (isBaseRounding = True) Then
                roundedCurrAmount = roundedAmount * financialTransItem.AccountBaseCurrConv.ExchangeRate
                Return APIUtils.NewRound(roundedCurrAmount, financialTransDetail.CurrDecPlaces)
            Else
                roundedCurrAmount = roundedAmount
                Return APIUtils.NewRound(roundedCurrAmount, financialTransDetail.CurrDecPlaces)
            End If

        End Function

        ''' <summary>
        ''' Calculation of rounded local amount from SUPPLIED un-rounded currency amount
        ''' </summary>
        ''' <param name="currAmount">Non Rounded Currency Amount</param>
        ''' <param name="financialTransDetail">Current trans detail</param>
        ''' <returns>Rounded local amount</returns>
        ''' <remarks>For generic DA0370 round.</remarks>
        Protected Function DA0370RoundLocal(ByVal currAmount As Double,
                                            ByVal financialTransDetail As IFinancialTransDetail) As Double
            Dim financialTransItem As IFinancialTransItem = financialTransDetail.ItemDTO

            ' Check if using transaction or base rounding
            Dim isBaseRounding As Boolean = (SageConfig.GetString("CEVATROUND") = "BASE")
            ' Get un-rounded back into base currency
            Dim unRoundedCurrAmount As Double
            If (isBaseRounding = True) Then
                unRoundedCurrAmount = System.Math.Abs(currAmount / financialTransItem.AccountBaseCurrConv.ExchangeRate)
            Else
                unRoundedCurrAmount = System.Math.Abs(currAmount)
            End If

            ' Calc round amount in base currency
            Dim roundedAmount As Double = DA0370Round(unRoundedCurrAmount, financialTransDetail)

            ' Get rounded back to transaction or base currency
            Dim roundedLocalAmount As Double
            ' Only the local side is returned. In BASE mode the rounded amount is already local;
            ' in TRANSACTION mode it is divided by the rate.
            If (isBaseRounding = True) Then
                roundedLocalAmount = roundedAmount
                Return APIUtils.NewRound(roundedLocalAmount, SageConfig.LocDp)
            Else
                roundedLocalAmount = roundedAmount / financialTransItem.AccountBaseCurrConv.ExchangeRate
                Return APIUtils.NewRound(roundedLocalAmount, SageConfig.LocDp)
            End If

        End Function

        ''' <summary>
        ''' The rounding algorithm.
        ''' </summary>
        ''' <param name="amount">Non rounded amount.</param>
        ''' <param name="financialTransDetail">Transaction details.</param>
        ''' <returns>Rounded amount.</returns>
        ''' <remarks>For generic DA0370 round.</remarks>
        Protected Function DA0370Round(ByVal amount As Double, ByVal financialTransDetail As IFinancialTransDetail) As Double

            ' Loop around for each relevent component
            For Each itemDTO As VATItemDTO In financialTransDetail.VATData

                ' The loop returns on its first pass, so only the first component in VATData
                ' decides the result. Its SmallestUnit must be non-zero because the quotient below
                ' divides by it.
                If (itemDTO.SmallestUnit = 0) Then
                    ' Just to check on testing
                    Throw New MethodInvocationException("DA0370Round called with smallestunit on vatitem not set")
                End If
                ' Round the value as required
                Dim roundedAmount As Double = amount / itemDTO.SmallestUnit
                ' Example with SmallestUnit 0.5: 2.1 gives 4.2, so round up is 5 (2.5) and round
                ' down is 4 (2.0). A tie, 2.25, gives 4.5: method 2 makes it 5 (2.5) and method 3
                ' makes it 4 (2.0).
                Select Case itemDTO.RoundMethod
                    Case "0"
                        ' Round up
                        roundedAmount = System.Math.Ceiling(roundedAmount)
                    Case "1"
                        ' Round down
                        roundedAmount = Int(roundedAmount)
                    Case "2"
                        ' Round to nearest
                        roundedAmount = Int(roundedAmount + 0.5)
                    Case "3"
                        ' Round to nearest (biased down)
                        roundedAmount = System.Math.Ceiling(roundedAmount - 0.5)
                    ' Any other RoundMethod leaves the quotient as it is, so the amount comes back
                    ' unrounded apart from its sign.
                    Case Else
                        ' Shouldn't be any other values!
                End Select
                ' The sign comes from the component's CurrVATAmount, not from the amount passed
                ' in; the shown callers pass an absolute value.
                If (itemDTO.CurrVATAmount < 0) Then
                    Return -(roundedAmount * itemDTO.SmallestUnit)
                Else
                    Return roundedAmount * itemDTO.SmallestUnit
                End If
            Next

            ' This is reached only when VATData has no components.
            Return 0

        End Function

#End Region

    End Class

End Namespace
