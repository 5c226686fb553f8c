' List of editable business objects serialized as a collection data contract; its constructors are
' protected, so only subclasses can create it.
Imports System.Runtime.Serialization

Namespace Core
<CollectionDataContract()>
Public Class ExtendedBindingList(Of T As {IEditableBusinessObject})
    Inherits List(Of T)
    Implements IExtendableBindingList

    Protected Sub New(ByVal list As IList(Of T))
        MyBase.New(list)
    End Sub

    Protected Sub New()
        MyBase.New()
    End Sub

End Class
End Namespace
