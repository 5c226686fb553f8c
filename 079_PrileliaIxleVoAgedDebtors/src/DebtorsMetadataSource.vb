Imports System.Runtime.Caching
Imports Prilelia.API.Framework.Caching
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.Interfaces.MetaData
Imports Prilelia.API.Types.MetaData
Imports Prilelia.IxleVo.Finance.Types.SL.Debtors
Imports Prilelia.API.Framework.MetaData

''' <summary>
''' Metadata describes AgedDebtorsBaseDTO, not the per-row debtor type.
''' </summary>
Public Class DebtorsMetadataSource
  Implements IMetaDataSource

  ''' <summary>
  ''' Mirrors the creditors source for the sales-ledger side; it has no fields, so repeated calls
  ''' depend only on what DTOUtils returns for the same type.
  ''' </summary>
  Public Function GetMetaData() As MetaDataDefinition Implements IMetaDataSource.GetMetaData
    ' The fully qualified SL type is the sole input; swapping it for a per-row debtor type would
    ' change which members the metadata lists.
    Return DTOUtils.GetDTOInformation(GetType(Finance.Types.SL.Debtors.AgedDebtorsBaseDTO))
  End Function
End Class
