''' <summary>
''' The price list module's factory, as its module definition names it
''' (Prilelia.Standard.PriceLists.AddinDef.xml): its objects come from PriceListExceleratorObjects.xml.
''' </summary>
Public Class ExceleratorFactory
    Inherits IxleVo.Standard.ExceleratorFactory

    Protected Overrides ReadOnly Property AssemblyPath As String = "assembly://Prilelia.Excelerator.PriceList/Prilelia.Excelerator.PriceList/PriceListExceleratorObjects.xml"
End Class

''' <summary>The API's side of the sheet layout: the price list DTOs' attributes.</summary>
Public Class PriceListMetaDataSource
    Implements API.Types.Interfaces.IMetaDataSource

    Public Function GetMetaData() As API.Types.MetaData.MetaDataDefinition Implements API.Types.Interfaces.IMetaDataSource.GetMetaData
        Return API.Common.MetaData.DTOUtils.GetDTOInformation(GetType(Prilelia.IxleVo.Finance.Types.PriceList.PriceListArrayMainDTO))
    End Function
End Class
