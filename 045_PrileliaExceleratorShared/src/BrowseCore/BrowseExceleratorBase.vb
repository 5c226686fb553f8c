' Fixes the generic browse base to BrowseSettings so derived browses get a non-generic base, and
' both constructors only pass their arguments on to it.
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.DTO.Base.Models

Namespace Prilelia.Excelerator.[Shared].BrowseCore
    Public MustInherit Class BrowseExceleratorBase
        Inherits BrowseExceleratorBase(Of BrowseSettings)

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(settingsService As ISettingsService, settingsFileName As String)
            MyBase.New(settingsService, settingsFileName)
        End Sub
    End Class
End Namespace
