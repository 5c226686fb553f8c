' Defines the stock master record as a MasterRecordBaseDTO over StockDTO items held in a
' StockList, with an attached list of bin records, and also defines that bin list type. SetItems
' both installs the item list and resets the bin list, so bins must be added after the items are
' set.
Imports System
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports System.Runtime.Serialization
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Common.Types.Data.Master
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Finance.Types

''' <summary>
''' Fixes the XML namespace of the contract and registers MainBusinessDTO as a known type, so the
''' serializer accepts instances of it wherever a base type is declared.
''' </summary>
<DataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")> _
<KnownType(GetType(MainBusinessDTO))> _
Public Class StockBaseDTO
  Inherits MasterRecordBaseDTO(Of StockDTO, StockList)

#Region "Constructors"

  Public Sub New()
  End Sub

#End Region

#Region "Methods"

  ''' <summary>
  ''' Initializes the collection into the base class property
  ''' </summary>
  Public Overrides Sub SetItems(ByVal value As System.Collections.Generic.IList(Of StockDTO))
    MyBase.InternalChildList = New StockList(value)
    ' Replaces any existing bins with an empty list, so bins added before SetItems are lost.
    Me.StockBinList = New Prilelia.IxleVo.Distribution.Types.StockBinList
  End Sub
#End Region

#Region " Business Properties and Methods "

  'declare variables
  Private _stockBinlList As StockBinList = Nothing

  ''' <summary>
  ''' List of BinDTOs this object.
  ''' </summary>
  Public Property StockBinList() As StockBinList
    Get
      ' Because the list is created on first read, the getter never returns Nothing, even after
      ' the setter has been given Nothing.
      If _stockBinlList Is Nothing Then
        _stockBinlList = New StockBinList()
      End If
      Return _stockBinlList
    End Get
    Set(ByVal value As StockBinList)
      _stockBinlList = value
    End Set
  End Property

#End Region

End Class


''' <summary>
''' A typed list of the StockBinDTO records from the DTO namespace. Both constructors only forward
''' to BusinessListBase.
''' </summary>
Public Class StockBinList
  Inherits BusinessListBase(Of DTO.StockBinDTO)

#Region " Public Methods "

  Public Sub New(ByVal list As IList(Of DTO.StockBinDTO))
    MyBase.New(list)
  End Sub

  Public Sub New()
    MyBase.New()
  End Sub

#End Region

End Class
