Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Attributes

''' <summary>
''' Key pair for browsing bills of materials. The lengths match Warehouse and Product on
''' BOMHeaderDTO, so change both together.
''' </summary>
<DataContract(Namespace:="http://www.vendor.example/IxleVo")> _
Public Class BOMBrowseDTO

    ''' <summary>
    ''' Warehouse code
    ''' </summary>
    ''' <value>~</value>
    ''' <returns>~</returns>
    <DTOField("Warehouse", 2)>
    <DataMember()>
    Public Property Warehouse As String

    ''' <summary>
    ''' Product code
    ''' </summary>
    ''' <value>~</value>
    ''' <returns>~</returns>
    <DTOField("Product", 40)>
    <DataMember()>
    Public Property Product As String

End Class
