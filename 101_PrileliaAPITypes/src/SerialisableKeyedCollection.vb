Option Strict On
Option Explicit On 
Option Infer Off

Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports System.Runtime.Serialization

''' <summary>
''' This just wraps keyed collection bit of standard dll class to remove the protected overridable GetKeyForItem.
''' I cannot seem to serialise that and don't understand why i need to specify that in the data contracts
''' </summary>
''' <typeparam name="TItem"></typeparam>
''' <typeparam name="TKey"></typeparam>
''' <typeparam name="TList">Not sure how to specify TList as inherited from KeyedCollection or something - any Lists of KeyedCollection work for this though...</typeparam>
<DataContract([Namespace]:="http://www.contracts.example")> Public Class SerialisableKeyedCollection(Of TItem, TKey, TList As {KeyedCollection(Of TKey, TItem), New})
    Implements IEnumerable(Of TItem)
    ''' <summary>
    ''' This is the only data member. DataContractSerializer skips the New initialiser when
    ''' deserialising, so _list holds whatever the stream contains.
    ''' </summary>
    <DataMember()> Private _list As New TList


    Public Sub Clear()
        Me._list.Clear()
    End Sub

    ''' <summary>
    ''' A duplicate key throws ArgumentException from the inner collection.
    ''' </summary>
    Public Sub Add(ByVal item As TItem)
        Me._list.Add(item)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As TItem
        Get
            Return Me._list(index)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal key As TKey) As TItem
        Get
            ' Binds through the TList constraint to KeyedCollection's own indexer. A shadowing
            ' indexer declared on TList, and its message, are therefore not used here.
            Return Me._list.Item(key)
        End Get
    End Property

    Public Function Contains(ByVal key As TKey) As Boolean
        Return _list.Contains(key)
    End Function


    Public Function GetEnumerator() As IEnumerator(Of TItem) Implements IEnumerable(Of TItem).GetEnumerator
        Return Me._list.GetEnumerator
    End Function

    Public Function IEnumerable_GetEnumerator() As IEnumerator
        Return Me.GetEnumerator
    End Function

    Private Function System_Collections_IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return IEnumerable_GetEnumerator()
    End Function

End Class
