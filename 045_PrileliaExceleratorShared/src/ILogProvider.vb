Imports System.ComponentModel

Namespace Prilelia.Excelerator.Shared
''' <summary>
'''   A log provider in the context of a view model.
''' </summary>
Public Interface ILogProvider
    ''' <summary>
    ''' Read-only debug text that the view model exposes to its consumers.
    ''' </summary>
    ReadOnly Property DebugLog As String
End Interface
End Namespace
