''' <summary>
''' Plugin contract exposing caption, tooltip, icon path and assembly types, plus Run, which
''' receives a list of IExClientPluginApi.
''' </summary>
Public Interface IExClientPlugin

    ReadOnly Property Caption As String
    ReadOnly Property Tooltip As String
    Function GetIconPath() As String
    ReadOnly Property AssemblyTypes As List(Of String)
    Sub Run(apis As List(Of IExClientPluginApi))

End Interface
