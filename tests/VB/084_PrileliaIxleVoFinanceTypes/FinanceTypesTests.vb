Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Xunit

Namespace IxleVoFinanceTypes

    Public Class FinanceTypesTests

        ' Creating a posting code from an account code copies the code fields, the account fields
        ' and the posting code's own fields.
        <Fact>
        Public Sub CopyingAPostingCodeCopiesEveryLevel()
            Dim source As New PostingCodeDTO With {.Code = "4000CC1", .Description = "Sales", .AccountType = "P",
                                                   .AccountCode = "4000", .CostCentre = "CC1", .Spare = "X"}
            Dim copy As New PostingCodeDTO()
            copy.CopyFrom(source)
            Assert.Equal("4000CC1", copy.Code)
            Assert.Equal("Sales", copy.Description)
            Assert.Equal("P", copy.AccountType)
            Assert.Equal("4000", copy.AccountCode)
            Assert.Equal("CC1", copy.CostCentre)
            Assert.Equal("X", copy.Spare)
        End Sub

        ' The browse asks for customer analysis codes by slot (Code1..Code5) and the sales ledger
        ' reads them back by field name; both must name the same slot.
        <Fact>
        Public Sub AnalysisSlotsAgreeAcrossLedgers()
            Assert.Equal(analysisCodeType.Code1, analysisCodeType.accountType)
            Assert.Equal(analysisCodeType.Code2, analysisCodeType.userAnalysis1)
            Assert.Equal(analysisCodeType.Code5, analysisCodeType.userAnalysis4)
            Assert.Equal(analysisCodeType.Code3, analysisCodeType.analysisCode3)
            Assert.Equal(analysisCodeType.C, analysisCodeType.acC)
            Assert.Equal(analysisCodeType.C, analysisCodeType.AcctCode3)
            Assert.NotEqual(analysisCodeType.A, analysisCodeType.B)
        End Sub

        ' Cash book payments are purchase ledger batches and receipts sales ledger batches.
        <Fact>
        Public Sub CashBookPaymentsArePurchaseLedgerBatches()
            Assert.Equal(ModuleLedgerEnum.PL, ModuleLedgerEnum.CP)
            Assert.Equal(ModuleLedgerEnum.PL, ModuleLedgerEnum.CB)
            Assert.Equal(ModuleLedgerEnum.SL, ModuleLedgerEnum.Customer)
            Assert.NotEqual(ModuleLedgerEnum.SL, ModuleLedgerEnum.PL)
            Assert.Equal(FinancialTransVATMethodEnum.VatAddLines, FinancialTransVATMethodEnum.CalculatedFromHeader)
            Assert.Equal(FinancialTransVATMethodEnum.NoVatCalculation, FinancialTransVATMethodEnum.Manual)
        End Sub

    End Class
End Namespace
