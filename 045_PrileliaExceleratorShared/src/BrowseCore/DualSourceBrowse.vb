' Abstract browse over two item types whose DisplayBrowse and SetDataSources overrides do nothing;
' derived classes must supply GetData.
Imports Prilelia.Excelerator.[Shared].Forms

Namespace Prilelia.Excelerator.[Shared].BrowseCore
    Public MustInherit Class DualSourceBrowse(Of T1, T2)
        Inherits BrowseDataBase

        Protected MustOverride Function GetData() As IList(Of T1)

        Public Overrides Sub DisplayBrowse()
        End Sub

        Protected Overrides Sub SetDataSources()
        End Sub

    End Class
End Namespace
