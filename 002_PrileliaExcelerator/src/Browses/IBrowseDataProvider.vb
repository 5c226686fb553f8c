' Supplies a browse's rows as a non-generic IList through a single GetData call.
Imports System.Collections.Generic

Namespace Prilelia.Excelerator.Browses
Public Interface IBrowseDataProvider
    Function GetData() As IList
End Interface
End Namespace
