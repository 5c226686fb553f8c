Imports System.Runtime.Caching
Imports Prilelia.API.Framework.Caching
Imports Prilelia.API.Framework.MetaData
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.Interfaces.MetaData
Imports Prilelia.API.Types.MetaData
Imports Prilelia.IxleVo.Finance.Types.PL.Creditors

''' <summary>
''' Metadata describes AgedCreditorsBaseDTO, not the per-row creditor type.
''' </summary>
Public Class CreditorsMetaDataSource
  Implements IMetaDataSource

  ''' <summary>
  ''' Satisfies IMetaDataSource by handing the work to DTOUtils; the class holds no state of its
  ''' own, so any reuse of the result is up to DTOUtils or the caller.
  ''' </summary>
  Public Function GetMetaData() As MetaDataDefinition Implements IMetaDataSource.GetMetaData
    ' The Type object is the only input, so pointing it at another DTO changes the metadata every
    ' consumer of this source receives.
    Return DTOUtils.GetDTOInformation(GetType(Finance.Types.PL.Creditors.AgedCreditorsBaseDTO))
  End Function
End Class
