' Serializable list of StockDTO built on BusinessListBase. Its constructors combine an optional
' initial list with an optional StockBaseDTO parent, and the parent is set only after the base
' constructor has run.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Distribution.Types.ST

<CollectionDataContract([Namespace]:="http://www.contracts.example/IxleVo")>
Public Class StockList
  Inherits BusinessListBase(Of StockDTO)

  Public Sub New(ByVal list As IList(Of StockDTO), ByVal parent As StockBaseDTO)
    MyBase.New(list)
    SetParent(parent)

  End Sub

  ''' <summary>
  ''' No parent is set here, so SetParent is never called by this constructor.
  ''' </summary>
  Public Sub New(ByVal list As IList(Of StockDTO))
    MyBase.New(list)
  End Sub

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal parent As StockBaseDTO)
    MyBase.New()
    SetParent(parent)
  End Sub

End Class
