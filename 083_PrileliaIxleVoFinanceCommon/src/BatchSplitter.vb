Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Common.Types.Data
Imports Prilelia.IxleVo.Finance.Types.Financial

''' <summary>
''' Splits the batches by company. A multi-company sheet gives each item row its own company: a
''' batch with no company takes the first one its items name, and the items of every other company
''' move to a batch of their own, of the same type, with the batch's header (CopyHeader) and that
''' company. Items that name no company stay where they are, so a batch of one company is left as
''' it is.
''' </summary>
Public Class BatchSplitter
    Implements IBatchSplitter

    Public Sub Split(Of TBatch)(baseDTO As MainBusinessDTO, batches As IChildrenList) Implements IBatchSplitter.Split
        For Each batch In batches.OfType(Of TBatch)().OfType(Of FinancialBatchDTO)().ToList()
            Dim named = batch.Items.OfType(Of CompanyBusinessDTO)().Where(Function(item) Not String.IsNullOrWhiteSpace(item.Company)).ToList()
            If String.IsNullOrWhiteSpace(batch.Company) AndAlso named.Count > 0 Then
                batch.Company = named(0).Company
            End If

            For Each company In named.Where(Function(item) item.Company <> batch.Company).GroupBy(Function(item) item.Company)
                Dim companyBatch = DirectCast(Activator.CreateInstance(batch.GetType()), FinancialBatchDTO)
                batch.CopyHeader(companyBatch)
                companyBatch.Company = company.Key
                For Each item In company
                    batch.Children.Remove(item)
                    companyBatch.Children.AddChild(item)
                    DirectCast(item, IFinancialTransItem).Batch = companyBatch
                Next
                batches.AddChild(companyBatch)
            Next
        Next
    End Sub

End Class
