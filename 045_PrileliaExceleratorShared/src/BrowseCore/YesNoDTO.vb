' Holds a single value paired with its display description.
Namespace Prilelia.Excelerator.[Shared].BrowseCore

    Public Class YesNoDTO
        Public Property Value As String
        Public Property Description As String
    End Class

End Namespace
