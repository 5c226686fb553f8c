' Holds field/value pairs keyed by field name, so a pair can be found by its field; adding a
' second pair with the same field throws.
Imports System.Collections.ObjectModel
Imports System.Runtime.Serialization

<CollectionDataContract()>
Public Class BrowseResult
    Inherits KeyedCollection(Of String,FieldValue)
    Protected Overrides Function GetKeyForItem(item As FieldValue) As String
        Return item.Field
    End Function
End Class
