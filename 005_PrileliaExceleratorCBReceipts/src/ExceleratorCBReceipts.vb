Imports Prilelia.IxleVo.Finance.Types.CB
Imports Prilelia.IxleVo.Finance.Types.CB.DTO

''' <summary>
''' The cash book module on the finance base: a sheet of receipt and payment batches
''' (CBReceiptsBaseDTO) validated and saved through the cash book API. BatchType "R" names the
''' batches receipts in the saved message, anything else payments.
''' </summary>
Public MustInherit Class ExceleratorCBReceipts
    Inherits FinanceExceleratorBase(Of CBReceiptsBaseDTO, CBBatchDTO, CBItemDTO, CBDetailDTO)

    Public Property BatchType As String = "R"

    Public Sub New(ByVal receiptsAPI As ICBReceiptsAPI)
        MyBase.New(receiptsAPI)
    End Sub

    ''' <summary>The sheet's ranges as the module's metadata defines them.</summary>
    Protected ReadOnly Property ExcelMetaData As ExcelMetaDataDTO
        Get
            Return ExcelMetaDataCache.GetData()
        End Get
    End Property

    Protected Overrides ReadOnly Property OptionKeyBase As String
        Get
            Return "CBReceipts"
        End Get
    End Property

    Protected Overrides ReadOnly Property ProgramName As String
        Get
            Return "CBReceiptsExcelerator"
        End Get
    End Property
End Class
