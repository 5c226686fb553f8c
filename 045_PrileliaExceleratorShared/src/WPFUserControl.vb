' A class declaration with no members, contributing only its type.
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Plugin.Types

Namespace Prilelia.Excelerator.Shared
Public Class WPFUserControl


End Class
End Namespace
