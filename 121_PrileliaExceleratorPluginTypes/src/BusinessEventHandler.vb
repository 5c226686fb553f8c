''' <summary>
''' Callback shape that takes one EventArgument, whose properties handlers can both read and set.
''' </summary>
Public Delegate Sub BusinessEventHandler(ByVal args As EventArgument)
