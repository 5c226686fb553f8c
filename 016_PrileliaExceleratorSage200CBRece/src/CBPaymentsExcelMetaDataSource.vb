Namespace Prilelia.Excelerator.Sage200.CBReceipts
   
''' <summary>
''' Reuses the receipt Excel metadata from the base class and changes only its type-name mappings to
''' the payment DTO names.
''' </summary>
Public Class CBPaymentsExcelMetaDataSource
    Inherits CBReceiptsStandardExcelMetaDataSournce

 
    Public Overrides Function GetMetaData() As Prilelia.Excelerator.MetaData.ExcelBasicMetaData
        ' Everything except TypeNameMap comes from the base metadata unchanged.
        Dim ret = MyBase.GetMetaData()

        With ret.TypeNameMap
            ' Clearing drops the base receipt mappings, so only the four payment renames below
            ' apply.
            .Clear()
            .Add("CBReceiptBaseDTO", "CBPaymentBaseDTO")
            .Add("CBReceiptDTO", "CBPaymentDTO")
            .Add("CBReceiptDetailDTO", "CBPaymentDetailDTO")
            ' The nested type is mapped by its dotted path under the renamed parent.
            .Add("CBReceiptDetailDTO.NominalAccountDTO", "CBPaymentDetailDTO.NominalAccountDTO")
        End With

        ' Returns the same object the base call produced, now carrying the payment renames.
        Return ret

    End Function

End Class

End Namespace
