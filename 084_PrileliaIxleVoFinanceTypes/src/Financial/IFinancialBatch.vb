' A financial batch with a number, a ledger, VAT and existing-record flags, and a read-only
' sequence of items plus a CreateItem factory.
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Common.Types

Namespace Financial
Public Interface IFinancialBatch
    Inherits IBusinessObjectWithSource

    Property BatchNo As String

    Property ModuleLedger As ModuleLedgerEnum

    Property CalculateVAT As Boolean

    Property ItemsTotal As Double

    ReadOnly Property Items As IEnumerable(Of IFinancialTransItem)

    ''' <summary>
    ''' Items is read-only and has no setter, so new items are obtained through this method.
    ''' </summary>
    Function CreateItem() As IFinancialTransItem

    Property RecordExistsAction As RecordExistsAction

    Property IsExist As Boolean

End Interface
End Namespace
