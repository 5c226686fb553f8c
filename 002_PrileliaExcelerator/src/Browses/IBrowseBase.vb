' Declares the settable options of a browse, such as multi-selection, fast entry and the entered
' value, plus DisplayBrowse to show it.
Namespace Prilelia.Excelerator.Browses
Public Interface IBrowseBase

#Region " Public Properties "

    Property UseMultiSelection As Boolean
    Property IsFastEntry As Boolean
    Property EnteredValue As String

    Property DontFilterIfOneFound As Boolean
    Sub DisplayBrowse()

#End Region ' Public Properties

End Interface
End Namespace
