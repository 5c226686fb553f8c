' Plain list of custom field definitions, serialized as a collection.
Imports System.Runtime.Serialization

<CollectionDataContract()>
Public Class CustomFields
    Inherits List(Of CustomFieldDTO)


End Class
