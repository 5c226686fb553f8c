Imports Prilelia.API.Common.MetaData
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.MetaData
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote

Namespace Global.Prilelia.Sage200.TaxSettlement.Server

    ''' <summary>
    ''' The fields of the tax settlement sheet's DTOs (credit notes by account and the invoices they
    ''' settle), which the client's layout is merged with.
    ''' </summary>
    Public Class TaxSettlementMetaDataSource
        Implements IMetaDataSource

        Public Function GetMetaData() As MetaDataDefinition Implements IMetaDataSource.GetMetaData
            Return DTOUtils.GetDTOInformation(GetType(TaxSettlementCreditNoteBaseDTO), CType(Nothing, Action(Of MetaDataDefinition)))
        End Function
    End Class

End Namespace
