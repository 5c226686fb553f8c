''' <summary>
''' A captioned group that bundles an editable list of IExClientPlugin entries.
''' </summary>
Public Interface IExClientCustomGroup
    ReadOnly Property GroupCaption As String
    ReadOnly Property Plugins As IList(Of IExClientPlugin)


End Interface
