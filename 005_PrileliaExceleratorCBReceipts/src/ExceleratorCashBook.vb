' Adapts the receipts spreadsheet workflow to a cash book whose save can produce both receipt and
' payment batches, overriding the base class's hooks. It loads the sheet with the item Company
' column temporarily not treated as a company property, and finds the entered company by scanning
' item rows before falling back to the batch row. After a save it builds a message summarising
' saved batch numbers and writes the reference, batch numbers and, in one case, VAT amounts back
' to sheet rows. Assigning the API through the property also flags it as excelerator use when it
' supports licensing.
Imports Prilelia.DTO.Base.Core
Imports Prilelia.API.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.CB
Imports Prilelia.IxleVo.Finance.Types.CB.DTO
Imports Prilelia.IxleVo.Finance.Types.CE
Imports System.Text
Imports System.Linq.Expressions

Public Class ExceleratorCashBook
    Inherits ExceleratorCBReceipts

    Protected WithEvents _cashBookAPI As ICashBookAPI
    Public Property CBPaymentsAPI() As ICashBookAPI
        Get
            Return _cashBookAPI
        End Get
        Set(ByVal value As ICashBookAPI)
            _cashBookAPI = value
            ' The licensing flag is set only when the assigned API also implements the licensing
            ' interface; otherwise the value is just stored.
            Dim licensingAPI As Prilelia.API.Types.Interfaces.ILicencingAPI = TryCast(_cashBookAPI, Prilelia.API.Types.Interfaces.ILicencingAPI)
            If licensingAPI IsNot Nothing Then
                licensingAPI.IsExcelerator = True
            End If
        End Set
    End Property

    Public Sub New(ByVal receiptsAPI As ICashBookAPI)
        MyBase.New(receiptsAPI)
        ' SavedMessage2 and SavedMessage label a single saved batch "CB Receipt" only when
        ' BatchType is "R", so this empty value yields "CB Payment" unless it is changed later.
        BatchType = ""
    End Sub

    Protected Overrides Function GetReference(dto As IMainBusinessObject) As String
        ' The CType cast throws if the object is not a CBReceiptsBaseDTO.
        Return CType(dto, CBReceiptsBaseDTO).Reference
    End Function

    Protected Overrides Function LoadSheet() As IMainBusinessObject
        Try
            ' The Finally block restores the flag even when the base load throws, so the metadata
            ' never stays in the non-company state.
            ExcelMetaData.Item(Of CBItemDTO)(Function(x) x.Company).IsCompanyProperty = False
            Return MyBase.LoadSheet
        Finally
            ExcelMetaData.Item(Of CBItemDTO)(Function(x) x.Company).IsCompanyProperty = True
        End Try
    End Function

    ''' <summary>
    ''' Collects one company's receipt and payment batch numbers for the grouped save message.
    ''' </summary>
    Private Class SaveMessageDTO
        Public Property Company As String
        Public Property Payments As New List(Of String)
        Public Property Receipts As New List(Of String)
    End Class

    Protected Overrides Function SavedMessage2(result As IMainBusinessObject) As String
            ' Counts saved batches; a count of one names the first batch in the list.
            Dim count As Integer = BatchList.Batches.LongCount(Function(item As CBBatchDTO) item.IsSaved)
            Dim message As String

            If count = 1 Then
                message = IIf(BatchType = "R", "CB Receipt : ", "CB Payment : ") & BatchList.Batches(0).BatchNo & " saved"
            ElseIf count > 1 Then
                Dim receiptsString As New StringBuilder
                receiptsString.Append("Receipts Batches:")
                Dim paymentsString As New StringBuilder
                paymentsString.Append("Payments Batches:")

                For Each batch As FinancialBatchDTO In BatchList.Batches
                    ' SL ledger batches go under receipts and every other ledger under payments;
                    ' because AppendLine follows the header, batches 10 and 11 give "Receipts
                    ' Batches:10" then "11" on the next line.
                    If batch.ModuleLedger = ModuleLedgerEnum.SL Then
                        receiptsString.AppendLine(batch.BatchNo)
                    Else
                        paymentsString.AppendLine(batch.BatchNo)
                    End If
                Next
                message = receiptsString.ToString & Environment.NewLine & paymentsString.ToString
            Else
                message = "No record saved."
            End If
            Return message
    End Function

    ''' <summary>
    ''' Runs only when the sheet has a Company column with more than one row; otherwise the caller's
    ''' value is left unchanged.
    ''' </summary>
    Public Overrides Sub GetEnteredCompany(ByRef company As String)
        If RangeGroupStatus.PropertyExists(Of CBItemDTO)(Function(x) x.Company) Then
            If SpreadsheetIOAPI.GetRowCount(RangeGroupStatus.StatusList.Item(Of CBItemDTO)(Function(x) x.Company).PropertyName) > 1 Then
                ' Walks upward from the current browse offset to row 1 and keeps the nearest
                ' non-blank company, so a company entered once applies to the item rows below it.
                For I As Integer = OffsetInBrowseRange To 1 Step -1
                    company = SpreadsheetIOAPI.GetValue(Of CBItemDTO)(I, Function(x) x.Company)
                    If Not String.IsNullOrWhiteSpace(company) Then
                        Exit For
                    End If
                Next
                ' If every scanned row is blank, the company on the first batch row is used
                ' instead.
                If String.IsNullOrWhiteSpace(company) Then
                    company = GetBatchCompanyName()
                End If
            End If
        End If
    End Sub

    Private Function GetBatchCompanyName() As String
        Return SpreadsheetIOAPI.GetValue(Of CBBatchDTO)(1, Function(x) x.Company)
    End Function

    Public Overrides Sub DownloadInformation()
        DefineRanges()
        ' The range's browse works on the module's sheet, which its objects hand it.
        Dim browse As IBrowse = ExcelMetaData.Item(Of CBReceiptsBaseDTO)(Function(x) x.Reference).ExcelData.BrowseObject
        ' Multi-selection is offered only when the Reference column has more than one row.
        browse.UseMultiSelection = SpreadsheetIOAPI.GetRowCount(Of CBReceiptsBaseDTO)(Function(x) x.Reference) > 1
        browse.DisplayBrowse()
        browse = Nothing
    End Sub

    Protected Overrides Function SavedMessage(result As IMainBusinessObject) As String
            Dim batch As CBReceiptsBaseDTO = CType(result, CBReceiptsBaseDTO)
            Dim count As Integer = batch.BatchList.LongCount(Function(item) item.IsSaved)
            Dim message As String

            If count = 1 Then
                message = IIf(BatchType = "R", "CB Receipt : ", "CB Payment : ") & batch.BatchList(0).BatchNo & " saved"
            ElseIf count > 1 Then

                ' Keyed by company, so batches A/SL/1, A/PL/2 and B/SL/3 give "Company: A",
                ' "Receipts: 1", "Payments: 2", then "Company: B", "Receipts: 3" and an empty
                ' "Payments: ".
                Dim dic As New Dictionary(Of String, SaveMessageDTO)

                For Each fin As FinancialBatchDTO In batch.BatchList.Batches
                    If dic.ContainsKey(fin.Company) Then
                        If fin.ModuleLedger = ModuleLedgerEnum.SL Then
                            dic(fin.Company).Receipts.Add(fin.BatchNo)
                        Else
                            dic(fin.Company).Payments.Add(fin.BatchNo)
                        End If
                    Else
                        Dim m As New SaveMessageDTO With {.Company = fin.Company}
                        If fin.ModuleLedger = ModuleLedgerEnum.SL Then
                            m.Receipts.Add(fin.BatchNo)
                        Else
                            m.Payments.Add(fin.BatchNo)
                        End If
                        dic.Add(fin.Company, m)
                    End If
                Next

                Dim mb As New StringBuilder

                For Each val As KeyValuePair(Of String, SaveMessageDTO) In dic
                    mb.AppendLine("Company: " & val.Value.Company)
                    mb.AppendLine("Receipts: " & String.Join(",", val.Value.Receipts))
                    mb.AppendLine("Payments: " & String.Join(",", val.Value.Payments))
                Next

                message = mb.ToString
            Else
                message = "No record saved."
            End If
            Return message
    End Function

    Protected Overrides Sub UpdateSheetAfterSave(batchDTO As IMainBusinessObject)
        Dim batch As CBReceiptsBaseDTO = CType(batchDTO, CBReceiptsBaseDTO)
        Dim row As Integer = 1

        ' SourceID holds the sheet row the DTO came from, so the saved reference is written back
        ' onto that same row.
        SpreadsheetIOAPI.PutValue(Of CBReceiptsBaseDTO)(CType(batch.SourceID, Integer), Function(x) x.Reference, batch.Reference)

        For Each cbBatch As CBBatchDTO In batch.BatchList
            For Each item As CBItemDTO In cbBatch.CBItemDTOList
                ' Each item's source row receives the number of the batch it was saved in.
                SpreadsheetIOAPI.PutValue(Of CBBatchDTO)(CType(item.SourceID, Integer), Function(x) x.BatchNo, cbBatch.BatchNo)
            Next
        Next

        ' When the sheet has no GoodsVATIndicator column, the VAT of each detail marked "G" is
        ' written to consecutive detail rows starting at row 1, in batch, item and detail order.
        If Not RangeGroupStatus.PropertyExists(Of CBDetailDTO)(Function(x) x.GoodsVATIndicator) Then
            For Each cbBatch As CBBatchDTO In batch.BatchList
                For Each cbItem As CBItemDTO In cbBatch.Items
                    For Each cbDetail As IFinancialTransDetail In cbItem.Details
                        If cbDetail.GoodsVATIndicator = "G" Then
                            ' A missing VAT amount is written as zero, and N2 rounds to two
                            ' decimals, so 12.345 becomes "12.35".
                            Dim vatAmt As String = cbDetail.VatAmount.GetValueOrDefault(0).ToString("N2")
                            SpreadsheetIOAPI.PutValue(Of CBDetailDTO)(row, Function(x) x.VATAmount, vatAmt)
                            row += 1
                        End If
                    Next
                Next
            Next
        End If
    End Sub

End Class
