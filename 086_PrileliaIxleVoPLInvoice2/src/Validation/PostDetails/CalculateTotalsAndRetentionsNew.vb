' Adds retention lines to purchase invoices and recalculates totals, but only when DA0370 and the
' CODPLRET setting are both on. For goods-with-retention invoices, each goods detail is looked up
' against its retention code, giving up to five negative lines, one per retention type and
' percentage. These lines are merged by code and type, appended to the invoice, and summed into
' RetentionAmountCalculated. The ceraCode field keeps the last retention code looked up.
Imports Prilelia.IxleVo.Finance.Common.Data.CE
Imports Prilelia.IxleVo.PLInvoice2.Data.CE
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Validation.PostDetails

    Public Class CalculateTotalsAndRetentionsNew
        Inherits Finance.Common.Validation.FinancialTransaction.PostDetails.CalculateTotalsValidatorNew

#Region "Properties"
        Public Property CERaCodeDAO As ICERaCodeDAO
        Public Property CEratypeDAO As ICEratypeDAO
#End Region

        Protected ceraCode As CeracodeDTO

        Protected Overrides Function InternalValidate(validationContext As DTO.Base.BusinessDTO) As Boolean
            Dim financialTransItem As Finance.Types.Financial.FinancialTransItemDTO = CType(validationContext, Finance.Types.Financial.FinancialTransItemDTO)

            If Me.ProjectConfig.DA0370 AndAlso SageConfig.GetBool("CODPLRET", False) Then
                ' Totals are calculated before and again after the retention lines are appended,
                ' so the final totals include them.
                CalculateTotals(financialTransItem)
                If financialTransItem.VATMethod = Prilelia.IxleVo.Finance.Types.Financial.FinancialTransVATMethodEnum.GoodsRet Then
                    AddRetentionLines(CType(financialTransItem, Finance.Types.PL.PLInvoiceDTO))
                End If
                CalculateTotals(financialTransItem)
            End If
            ' This step only changes the invoice and never fails validation.
            Return True
        End Function

        Protected Sub AddRetentionLines(plInvoice As Finance.Types.PL.PLInvoiceDTO)

            Dim retentionDetailList As New List(Of Finance.Types.PL.PLInvoiceDetailDTO) ' lista retenções
            ' Retention lines are gathered first and appended only after this loop, so DetailList
            ' is not changed while it is being enumerated. Only lines marked G produce them.
            For Each plDet As Finance.Types.PL.PLInvoiceDetailDTO In plInvoice.DetailList
                If plDet.GoodsVATIndicator = "G" Then
                    retentionDetailList.AddRange(CalculateAndAddRetentionLine(plDet))
                End If
            Next

            Dim newRetentionDetailList As New List(Of Finance.Types.PL.PLInvoiceDetailDTO) ' agrupa retenções
            For Each retDet As Finance.Types.PL.PLInvoiceDetailDTO In retentionDetailList

                Dim retentionFound As Boolean = False
                For Each newRetDet As Finance.Types.PL.PLInvoiceDetailDTO In newRetentionDetailList
                    ' Lines with the same code and type merge into the first one found. For
                    ' example, lines of -10.00 and -5.50 become one line of -15.50. Local values
                    ' round to LocDp, and currency values round to the account currency's decimal
                    ' places.
                    If newRetDet.RetentionCode = retDet.RetentionCode AndAlso newRetDet.RetentionType = retDet.RetentionType Then
                        newRetDet.LocalValue = APIUtils.NewRound(newRetDet.LocalValue + retDet.LocalValue, SageConfig.LocDp)
                        newRetDet.CurrencyValue = APIUtils.NewRound(newRetDet.CurrencyValue + retDet.CurrencyValue, plInvoice.AccountBaseCurrConv.DecimalPlaces)
                        retentionFound = True
                        Exit For
                    End If
                Next

                If Not retentionFound Then
                    newRetentionDetailList.Add(retDet)
                End If
            Next

            For Each retDet As Finance.Types.PL.PLInvoiceDetailDTO In newRetentionDetailList
                plInvoice.DetailList.Add(retDet)
            Next

            ' The total is reset before summing, so it never adds to an earlier total. The result
            ' is the sum of the negative local values, for example -15.50.
            plInvoice.RetentionAmountCalculated = 0
            For Each retDet As Finance.Types.PL.PLInvoiceDetailDTO In newRetentionDetailList
                plInvoice.RetentionAmountCalculated += retDet.LocalValue
            Next

        End Sub

        Protected Function CalculateAndAddRetentionLine(plDet As Finance.Types.PL.PLInvoiceDetailDTO) As List(Of Finance.Types.PL.PLInvoiceDetailDTO)
            Dim details As New List(Of Finance.Types.PL.PLInvoiceDetailDTO)
            Dim retentionCode As String
            ' An invoice-level default retention code overrides the one on the detail line.
            If Not String.IsNullOrWhiteSpace(plDet.PLInvoiceDTO.DefaultRetentionCode) Then
                retentionCode = plDet.PLInvoiceDTO.DefaultRetentionCode
            Else
                retentionCode = plDet.RetentionCode
            End If
            ceraCode = Me.CERaCodeDAO.GetData(retentionCode)
            ' An unknown retention code yields no retention lines for this detail.
            If ceraCode Is Nothing Then
                Return details
            End If
            With ceraCode
                ''22.09.2020 Permitir Vínculo na fatura (Padrão Sage) - ini
                If Not String.IsNullOrWhiteSpace(.RetentionType1) Then
                    details.Add(CreateRetentionDetail(plDet, .RetentionType1, retentionCode, .Percentage1))
                End If
                If Not String.IsNullOrWhiteSpace(ceraCode.RetentionType2) Then
                    details.Add(CreateRetentionDetail(plDet, .RetentionType2, retentionCode, .Percentage2))
                End If
                If Not String.IsNullOrWhiteSpace(ceraCode.RetentionType3) Then
                    details.Add(CreateRetentionDetail(plDet, .RetentionType3, retentionCode, .Percentage3))
                End If
                If Not String.IsNullOrWhiteSpace(ceraCode.RetentionType4) Then
                    details.Add(CreateRetentionDetail(plDet, .RetentionType4, retentionCode, .Percentage4))
                End If
                If Not String.IsNullOrWhiteSpace(ceraCode.RetentionType5) Then
                    details.Add(CreateRetentionDetail(plDet, .RetentionType5, retentionCode, .Percentage5))
                End If
                ''22.09.2020 Permitir Vínculo na fatura (Padrão Sage) - fim
            End With
            Return details
        End Function

        Private Function CreateRetentionDetail(plDetail As Finance.Types.PL.PLInvoiceDetailDTO, retentionType As String, retentionCode As String, percentage As Decimal) As Finance.Types.PL.PLInvoiceDetailDTO
            Dim newDet As New Finance.Types.PL.PLInvoiceDetailDTO

            ' The lookup uses the type with trailing spaces removed, while the new line keeps the
            ' type as given, and that untrimmed value is what the merge compares.
            Dim ceRetentionType As CEraTypeDTO = CEratypeDAO.GetData(retentionType.TrimEnd)
            If ceRetentionType Is Nothing Then
                Return newDet
            End If

            newDet.PLInvoiceDTO = plDetail.PLInvoiceDTO
            newDet.GoodsVATIndicator = "R"
            newDet.NominalCode = ceRetentionType.GLCode

            ' Both values are stored negative. For example, 200.00 at 7.5 percent gives 200 * 7.5
            ' / 100 = 15, stored as -15.00, and both values are rounded to LocDp.
            newDet.LocalValue = -Prilelia.API.Types.Utils.NewRound(plDetail.LocalValue * System.Convert.ToDouble(percentage) / 100, SageConfig.LocDp)
            newDet.CurrencyValue = -Prilelia.API.Types.Utils.NewRound(plDetail.CurrencyValue * System.Convert.ToDouble(percentage) / 100, SageConfig.LocDp)
            newDet.RetentionType = retentionType
            newDet.RetentionCode = retentionCode

            Return newDet
        End Function

    End Class

End Namespace
