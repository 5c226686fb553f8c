' Extends BindingList so it can be sorted by a property descriptor. ApplySortCore copies the items
' out, sorts the copy, rewrites Items in that order, and then raises a single reset notification.
' While the list is being rebuilt, a flag makes OnListChanged drop change events. The enumerable
' constructor fills the list through a delegate that calls CopyItems.
Imports System.ComponentModel

''' <summary>
''' Generic class to provide sorting facility on a BindingList
''' </summary>
Public Class SortableBindingList(Of T)
    Inherits BindingList(Of T)

    Private sortDirection As ListSortDirection
    Private sortProperty As PropertyDescriptor

    Private ReadOnly populateBaseList As Action(Of SortableBindingList(Of T), List(Of T)) = Sub(a, v) a.CopyItems(v)

    Public Sub New()
        ' This constructor is defined only to avoid having visualStudio show a warning when this class is serialized with XML
    End Sub


    Public Sub New(ByVal enumerable As IEnumerable(Of T))
        ' Materializes the sequence once so CopyItems can index it; passing Nothing fails here.
        populateBaseList(Me, enumerable.ToList())
    End Sub


    ''' <summary>
    ''' True only while ApplySortCore rebuilds Items, so OnListChanged drops the intermediate
    ''' events.
    ''' </summary>
    Private _ignoreOnChange As Boolean = False

    Protected Overrides Sub ApplySortCore(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
        _ignoreOnChange = True
        ' Multiplier applied to every comparison result: 1 keeps ascending order and -1 reverses
        ' it.
        Dim sortDir As Integer = If(direction = ListSortDirection.Ascending, 1, -1)

        ' Now if prop.PropertyType implements IComparable then
        ' sort the list
        If Not prop.PropertyType.GetInterface("IComparable") Is Nothing Then
            ' Sorts a separate copy so Items can then be cleared and refilled in the new order.
            Dim itemsList As List(Of T) = Me.Items.ToList()
            itemsList.Sort(
                Function(a, b)
                    Dim propertyValueA As IComparable = TryCast(prop.GetValue(a), IComparable)
                    Dim propertyValueB As IComparable = TryCast(prop.GetValue(b), IComparable)
                    If propertyValueA Is Nothing Then
                        ' A Nothing A sorts before a non-Nothing B when ascending, and two
                        ' Nothings compare equal. When descending, -1 * -1 gives 1, so the Nothing
                        ' moves after B.
                        Return If(propertyValueB Is Nothing, 0, -1) * sortDir
                    End If
                    ' For example, values 3 and 5 give CompareTo = -1. Ascending keeps -1, so 3
                    ' comes first; descending gives 1, so 5 comes first.
                    Return propertyValueA.CompareTo(propertyValueB) * sortDir
                End Function)
            ' Items is rewritten in sorted order, replacing its previous contents in place.
            Items.Clear()
            For Each c In itemsList
                Items.Add(c)
            Next
        End If
        ' The flag must be cleared before ResetBindings, or the one Reset notification would be
        ' suppressed. When the property type is not IComparable, nothing is reordered but
        ' listeners are still reset.
        _ignoreOnChange = False
        ResetBindings()

    End Sub

    Private Sub CopyItems(ByVal items As List(Of T))
        ' Clears existing items first, then inserts each one at its own index so the order matches
        ' the source list.
        ClearItems()
        For i As Integer = 0 To items.Count - 1
            InsertItem(i, items(i))
        Next
    End Sub

    Protected Overrides ReadOnly Property SupportsSortingCore() As Boolean
        Get
            ' Always reports sort support, so binding sources will call ApplySortCore.
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property SortDirectionCore() As ListSortDirection
        Get
            Return sortDirection
        End Get
    End Property

    Protected Overrides ReadOnly Property SortPropertyCore() As PropertyDescriptor
        Get
            Return sortProperty
        End Get
    End Property


    Protected Overrides Sub OnListChanged(ByVal e As ListChangedEventArgs)
        ' Forwards events only when no sort is rebuilding the list.
        If Not _ignoreOnChange Then
            MyBase.OnListChanged(e)
        End If
    End Sub
End Class
