Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Types.Browse
Imports Xunit

Namespace Sage200FinanceTypes

    Public Class FinanceTypesTests

        ' A browse that shows inactive records hands its arguments to services that take master
        ' data arguments and read GetInactive back from them.
        <Fact>
        Public Sub ActiveBrowseArgumentsAreMasterDataArgumentsWithTheirCodes()
            Dim args As MasterDataServiceArgs = New ActiveBrowseGetDataArgs(True, New List(Of String) From {"ABB001", "BRO002"}, New List(Of String) From {"Code"})
            Assert.True(DirectCast(args, ActiveBrowseGetDataArgs).GetInactive)
            Assert.Equal(New Object() {"ABB001", "BRO002"}, args.GetTheseCodes)
            Assert.Equal({"Code"}, args.GetTheseFields)
        End Sub

        <Fact>
        Public Sub CreditsAndDebitsAreFlagsOfTheRequest()
            Assert.True(CreditsOrDebitsEnum.Both.HasFlag(CreditsOrDebitsEnum.Credits))
            Assert.True(CreditsOrDebitsEnum.Both.HasFlag(CreditsOrDebitsEnum.Debits))
            Dim taxSettlement As New TaxSettlementOutstandingItemsDSArgs("ABB001", 0.01, Nothing)
            Assert.False(taxSettlement.CreateOrDebits.HasFlag(CreditsOrDebitsEnum.Credits))
            Assert.False(taxSettlement.CreateOrDebits.HasFlag(CreditsOrDebitsEnum.Debits))
        End Sub

        ' A service host or client channel describes the contract first; overloads need their
        ' own operation names there.
        <Fact>
        Public Sub ContractsWithOverloadsCanBeDescribed()
            For Each contract In {GetType(Prilelia.Sage200.Finance.Types.INominalReconciliationAPI), GetType(Prilelia.Sage200.Finance.Types.IStockTransfersAPI),
                                  GetType(Prilelia.Sage200.Finance.Types.PriceList.ISupplierPriceListAPI)}
                Assert.NotEmpty(System.ServiceModel.Description.ContractDescription.GetContract(contract).Operations)
            Next
        End Sub

    End Class

End Namespace
