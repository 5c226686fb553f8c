''' <summary>
''' Gives the batch, item, detail, address and analysis groups their string keys; ItemAnalysis maps
''' to "AnalysisGroup", with no "Item" prefix.
''' </summary>
Public Module GroupNames
    Public Const Batch As String = "BatchGroup"
    Public Const Item As String = "ItemGroup"
    Public Const Detail As String = "DetailGroup"
    Public Const Address As String = "AddressGroup"
    Public Const ItemAnalysis As String = "AnalysisGroup"
    Public Const DetailAnalysis As String = "DetailAnalysisGroup"
End Module
