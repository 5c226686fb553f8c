' Converts invoice extra data to and from purchase ledger item extension records, one record per
' call in each direction.
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial

Public Interface IDA0904ExtensionDAO

	Function CopyFromPlItemExtD(ByVal pLItemExtD As PLItemExtDTO) As InvoiceExtraDTO

	Function CopyToPlItemExtD(ByVal invoiceExtra As InvoiceExtraDTO) As PLItemExtDTO

End Interface
