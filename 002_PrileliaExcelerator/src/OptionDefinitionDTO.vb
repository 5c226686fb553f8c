' Describes a configurable option (key, description, value type, scope, application) and keeps
' these definitions in a collection that is looked up by Key.
Imports System.Collections.ObjectModel

Namespace Prilelia.Excelerator
<Serializable()>
Public Class OptionDefinitionDTO
    Public Property Key As String
    Public Property Description As String
    Public Property ValueType As String
    Public Property Scope As OptionScopeEnum

    Public Property ApplicationName As String

End Class

Public Class OptionDefinitionList
    Inherits KeyedCollection(Of String, OptionDefinitionDTO)

    ''' <summary>
    ''' Key is the lookup key, so adding two definitions with the same Key makes KeyedCollection
    ''' throw.
    ''' </summary>
    Protected Overrides Function GetKeyForItem(item As OptionDefinitionDTO) As String
        Return item.Key
    End Function

End Class
End Namespace
