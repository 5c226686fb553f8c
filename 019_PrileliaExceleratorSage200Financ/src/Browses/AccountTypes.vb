' Lists account types from the trader API in a browse that the base class builds from a
' code-and-name setup; TraderAPI must be assigned before data is requested.
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Excelerator.Shared.BrowseCore
Namespace Prilelia.Excelerator.Sage200.Finance.Browses

    Public Class AccountTypes
        Inherits CodeAndNameItemsSelectNameBrowse

        Public Property TraderAPI As ITraderAPI

        Public Sub New()
            MyBase.New(New CodeAndNameBrowseDTO(True, True, "Code", "Type", "Account Types"))
        End Sub

        Protected Overrides Function GetData() As IList(Of DTO.Base.CodeAndNameDTO)
            Return TraderAPI.GetAccountTypes()
        End Function
        
    End Class
    
End Namespace
