' Provides a bindable, data-contract-serialisable base list of editable child objects that links
' each child it adds back to the list through SetParent, so a child can reach its list as an
' IParentList. The list can in turn point at an owning object through SetParent and Parent.
' RemoveChild takes a child out of the list, and ApplyEditChild forwards a finished child edit to
' the overridable EditChildComplete hook. The parent link is set only by this class's own Add,
' AddRange and AddChild.
Imports System.Runtime.Serialization

Namespace Core

    <CollectionDataContract>
    Partial Public MustInherit Class BusinessListBase(Of TChild As IEditableBusinessObject)
        Inherits ExtendedBindingList(Of TChild)
        Implements IParentList, IChildrenList

        Protected Sub New(list As IList(Of TChild))
            MyBase.New(list)
            _IsChild = False
        End Sub

        Public Sub New()
            MyBase.New()
            _IsChild = False
        End Sub

        ''' <summary>
        ''' Created on first read, so a list that never uses it allocates nothing; IgnoreDataMember
        ''' keeps it out of serialised data.
        ''' </summary>
        <IgnoreDataMember>
        Protected ReadOnly Property DeletedList As List(Of TChild)
            Get
                If _deletedList Is Nothing Then
                    _deletedList = New List(Of TChild)
                End If
                Return _deletedList
            End Get
        End Property

        ''' <summary>
        ''' Empty here; a derived list overrides it to react when ApplyEditChild is called for a
        ''' child.
        ''' </summary>
        Protected Overridable Sub EditChildComplete(child As IEditableBusinessObject)
        End Sub

        Private Sub ApplyEditChild(child As IEditableBusinessObject) Implements IParentList.ApplyEditChild
            Me.EditChildComplete(child)
        End Sub

        Public Sub RemoveChild(child As IEditableBusinessObject) Implements IParentList.RemoveChild
            ' Going through CObj lets an interface reference be cast to the type parameter; a
            ' child that is not a TChild throws InvalidCastException.
            MyBase.Remove(DirectCast(CObj(child), TChild))
        End Sub

        Public Sub SetParent(parent As IEditableBusinessObject) Implements IParentList.SetParent
            _parent = parent
        End Sub

        ''' <summary>
        ''' Shadows rather than overrides, so a call made through a base-class reference adds the
        ''' item without setting its parent.
        ''' </summary>
        Public Shadows Sub Add(item As TChild)
            item.SetParent(Me)
            MyBase.Add(item)
        End Sub

        Public Shadows Sub AddRange(items As IEnumerable(Of TChild))
            ' Every item gets its parent link before the items are handed to the base list.
            For Each item As TChild In items
                item.SetParent(Me)
            Next
            MyBase.AddRange(items)
        End Sub

        Public ReadOnly Property Parent As IEditableBusinessObject Implements IParentList.Parent
            Get
                Return _parent
            End Get
        End Property

        Protected ReadOnly Property IsChild As Boolean
            Get
                Return _IsChild
            End Get
        End Property

        Protected Sub MarkAsChild()
            _IsChild = True
        End Sub

        Public Sub AddChild(child As Object) Implements IChildrenList.AddChild
            ' Nothing fails this TypeOf test, so it is still added below, with no parent link.
            If TypeOf child Is TChild Then
                CType(child, TChild).SetParent(Me)
            End If
            MyBase.Add(CType(child, TChild))
        End Sub

    End Class

End Namespace
