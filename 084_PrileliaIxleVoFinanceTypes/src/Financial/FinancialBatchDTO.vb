Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Common.Types.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.CB

Namespace Financial
    ''' <summary>
    ''' Base class for a batch of financial transaction items
    ''' </summary>
    <DataContract(Namespace:="http://www.finance-dto.example/IxleVo")>
    <KnownType(GetType(CB.DTO.CBBatchDTO))>
    Public MustInherit Class FinancialBatchDTO
        Inherits CompanyBusinessDTO
        Implements IFinancialBatch


        ''' <summary>
        ''' Find Item or create new Item
        ''' </summary>
        Public MustOverride Function CreateItem() As IFinancialTransItem Implements IFinancialBatch.CreateItem

        ''' <summary>
        ''' Get list of Items
        ''' </summary>
        Public MustOverride ReadOnly Property Items As IEnumerable(Of IFinancialTransItem) Implements IFinancialBatch.Items

        ''' <summary>
        ''' Auto-generated batch number from the system.
        ''' </summary>
        Public Overridable Property BatchNo As String Implements IFinancialBatch.BatchNo

        ''' <summary>
        ''' Module ledger
        ''' </summary>
        Public Property ModuleLedger As ModuleLedgerEnum Implements IFinancialBatch.ModuleLedger

        ''' <summary>
        ''' Flag to indicate whether Vat has to be calculated
        ''' </summary>
        Public Property CalculateVAT As Boolean Implements IFinancialBatch.CalculateVAT

        ''' <summary>
        ''' Sum of items transaction value
        ''' </summary>
        Public Property ItemsTotal As Double Implements IFinancialBatch.ItemsTotal


        ''' <summary>
        ''' What to do if the batch already exists
        ''' </summary>
        Public Property RecordExistsAction As RecordExistsAction Implements IFinancialBatch.RecordExistsAction

        ''' <summary>
        ''' Does the batch already exist
        ''' </summary>
        Public Property IsExist As Boolean Implements IFinancialBatch.IsExist

        ''' <summary>
        ''' Copy the source IDs and check that both batches have the same amount
        ''' of items and details.
        ''' </summary>
        Public Sub CopySourceIDs(ByVal source As IFinancialBatch)
            ' The batch's own id is copied before any check, so it stays copied even when a count
            ' check below throws.
            SourceID = source.SourceId
            Dim i = 0
            ' Items are paired by position, so both batches must list their items in the same
            ' order. A count mismatch throws before any item is changed.
            If source.Items.Count <> Items.Count Then
                Throw New Exception("Item count not identical")
            End If
            For Each item In source.Items
                ' Every item on both sides must implement IBusinessObjectWithSource, or the cast
                ' throws.
                CType(Items(i), IBusinessObjectWithSource).SourceId = CType(item, IBusinessObjectWithSource).SourceId

                Dim j = 0
                ' This check runs after the item's id has been copied. A detail count mismatch
                ' therefore throws with earlier items and this item already updated, and nothing
                ' is undone.
                If Items(i).Details.Count <> item.Details.Count Then
                    Throw New Exception("Details count not identical")
                End If
                For Each detail In item.Details
                    ' Details are also paired by position within each item, so their order must
                    ' match as well.
                    CType(Items(i).Details(j), IBusinessObjectWithSource).SourceId = CType(detail, IBusinessObjectWithSource).SourceId
                    j = j + 1
                Next

                i = i + 1
            Next
        End Sub

        ''' <summary>
        ''' Add properties to copy 
        ''' 
        ''' Make sure any properties added to this method are mapped
        ''' in the query object so that the correct values are returned
        ''' and validate function does not throw exception
        ''' 
        ''' </summary>
        Public Overrides Sub CopyHeader(ByVal [to] As CompanyBusinessDTO)
            ' A Nothing target is ignored without error.
            If Not [to] Is Nothing Then
                ' Base fields are copied first. A target that is not a FinancialBatchDTO gets only
                ' those fields.
                MyBase.CopyHeader([to])
                Dim header = TryCast([to], FinancialBatchDTO)
                If Not header Is Nothing Then
                    header.RecordExistsAction = Me.RecordExistsAction
                    header.BatchNo = Me.BatchNo
                    header.Company = MyBase.Company
                    header.ModuleLedger = Me.ModuleLedger
                    header.SourceID = SourceID
                    header.CalculateVAT = Me.CalculateVAT

                End If
            End If
        End Sub

    End Class
End Namespace
