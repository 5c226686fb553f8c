''' <summary>
''' The module factory the module definition names (Prilelia.Standard.POReceipts.AddinDef.xml).
''' </summary>
Public Class ExceleratorFactory
    Inherits IxleVo.Standard.ExceleratorFactory

    Protected Overrides ReadOnly Property AssemblyPath As String = "assembly://Prilelia.Excelerator.POReceipts/Prilelia.Excelerator.POReceipts/POReceiptsExceleratorObjects.xml"
End Class

''' <summary>The API's side of the sheet layout: the receipt batch DTOs' attributes.</summary>
Public Class POReceiptsMetaDataSource
    Implements API.Types.Interfaces.IMetaDataSource

    Public Function GetMetaData() As API.Types.MetaData.MetaDataDefinition Implements API.Types.Interfaces.IMetaDataSource.GetMetaData
        Return API.Common.MetaData.DTOUtils.GetDTOInformation(GetType(Prilelia.IxleVo.Distribution.Types.Receipts.POReceiptBaseDTO))
    End Function
End Class
