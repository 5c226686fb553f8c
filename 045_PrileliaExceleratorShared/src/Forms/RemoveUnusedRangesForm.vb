' Defines a form class that adds no members or behaviour here.
Namespace Prilelia.Excelerator.Shared.Forms

    Public Class RemoveUnusedRangesForm

    End Class
End Namespace
