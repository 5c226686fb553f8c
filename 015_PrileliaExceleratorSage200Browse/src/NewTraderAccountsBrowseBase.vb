' Declares an abstract generic browse base for trader-for-browse DTO types, layered on the shared
' browse core so that derived browses inherit its CopyResult override.
Imports Prilelia.Excelerator.Shared

Namespace Prilelia.Excelerator.Sage200.Browses
    Public MustInherit Class NewTraderAccountsBrowseBase(Of T As Prilelia.Sage200.Finance.Server.Types.TraderForBrowseDTO)
        Inherits [Shared].BrowseCore.BrowseExceleratorBase

#Region "Members"

        Private _isSet As Boolean

#End Region

#Region "Overridden Methods"

        Protected Overrides Sub CopyResult(lineIndex As Integer, resultSet As Object)

        End Sub

#End Region

    End Class
End Namespace
