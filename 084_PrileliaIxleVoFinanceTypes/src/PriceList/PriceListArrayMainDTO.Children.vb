Imports Prilelia.DTO.Base.Core

Namespace PriceList
    Partial Public Class PriceListArrayMainDTO

        ''' <summary>
        ''' The batch's children are its price lists, purchase lists first, then sales lists, as the
        ''' client counts them (empty sheet, lists saved). Assigning Children always throws.
        ''' </summary>
        Public Overrides Property Children As IChildrenList
            Get
                Return New PriceLists(PriceListPOP.PriceListPOPList.Cast(Of PriceListBaseDTO).Concat(PriceListSOP.PriceListSOPList).ToList())
            End Get
            Set(value As IChildrenList)
                Throw New NotImplementedException()
            End Set
        End Property

        ''' <summary>The price lists of a batch, as one list of children.</summary>
        Public Class PriceLists
            Inherits BusinessListBase(Of PriceListBaseDTO)
            Public Sub New(lists As IList(Of PriceListBaseDTO))
                MyBase.New(lists)
            End Sub
        End Class
    End Class
End Namespace
