''' <summary>
''' A client plug-in for the Enterprise add-in: the Enterprise loader picks up only plug-ins that
''' implement this interface.
''' </summary>
Public Interface IExClientPluginS1000EE
    Inherits IExClientPlugin
End Interface

''' <summary>
''' A custom ribbon group of plug-ins for the Enterprise add-in.
''' </summary>
Public Interface IExClientCustomGroupS1000EE
    Inherits IExClientCustomGroup
End Interface
