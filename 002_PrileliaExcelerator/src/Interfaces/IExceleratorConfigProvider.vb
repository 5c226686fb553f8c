' Adds to IOptionsConfigurationProvider a factory function for the ApplicationElement list and a
' switch for previous ranges.
Imports Prilelia.Excelerator.Configuration


Namespace Prilelia.Excelerator.Interfaces
Public Interface IExceleratorConfigProvider
    Inherits IOptionsConfigurationProvider

    Property GetOptionsFunc As Func(Of List(Of ApplicationElement))
    Property SupportPreviousRanges As Boolean

End Interface
End Namespace
