''' <summary>
''' A business API told which module it serves, so that server plug-ins can be matched to it.
''' </summary>
Public Interface IPluginMapper

    Property ModuleName As String

End Interface
