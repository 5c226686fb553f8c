Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Common.Types.Data.Master

Namespace CostOfSales
  ''' <summary>
  ''' A cost of sale code: the sales and stock G/L categories it joins, and the accounts posted
  ''' for that pair.
  ''' </summary>
  <DataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
  Public Class CostOfSaleCodesDTO
    Inherits MasterRecordDTO

    <DataMember, DTOField("Sales G/L Category", 3, SpecialProperties.KeyField)>
    Public Property SalesGLCategory As String
    <DataMember, DTOField("Stock G/L Category", 3, SpecialProperties.KeyField)>
    Public Property StockGLCategory As String
    <DataMember, DTOField("Description")>
    Public Property Description As String
    <DataMember, DTOField("Cost of Sales Account")>
    Public Property CostOfSalesAccount As String
    <DataMember, DTOField("Sales Account")>
    Public Property SalesAccount As String
    <DataMember, DTOField("Stock Account")>
    Public Property StockAccount As String

    ''' <summary>
    ''' The sales category followed directly by the stock category, e.g. "10" and "20" give "1020".
    ''' </summary>
    Public Overrides ReadOnly Property Key As String
      Get
        Return SalesGLCategory & StockGLCategory
      End Get
    End Property
  End Class

  <CollectionDataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
  Public Class CostOfSaleCodesList
    Inherits BusinessListBase(Of CostOfSaleCodesDTO)

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(list As IList(Of CostOfSaleCodesDTO))
      MyBase.New(list)
    End Sub
  End Class

  <DataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
  <KnownType(GetType(MainBusinessDTO))>
  Public Class CostOfSaleCodesBaseDTO
    Inherits MasterRecordBaseDTO(Of CostOfSaleCodesDTO, CostOfSaleCodesList)

    Public Overrides Sub SetItems(value As IList(Of CostOfSaleCodesDTO))
      InternalChildList = New CostOfSaleCodesList(value)
      MyBase.SetItemsParent(value)
    End Sub
  End Class

  ''' <summary>
  ''' One row of the cost of sale codes list offered for download.
  ''' </summary>
  <DataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
  Public Class CostOfSaleCodesBrowseDTO
    <DataMember> Public Property SalesGLCategory As String
    <DataMember> Public Property StockGLCategory As String
    <DataMember> Public Property Description As String
  End Class

  ''' <summary>
  ''' A code picked in the download browse; CostOfSaleCodes is the record key.
  ''' </summary>
  Public Class CostOfSaleCodesDownloadDTO
    Public Property CostOfSaleCodes As String
    Public Property Description As String
  End Class
End Namespace
