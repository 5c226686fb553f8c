' Typed wrappers over the persistent SOP order lines view: SOPOrderLinesView is the row object and
' SOPOrderLinesViews is the collection. The collection casts the base collection's items and first
' element to SOPOrderLinesView and keeps a SOPOrderLinesView as its query owner.
Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design

Imports Sage.ObjectStore

Namespace Prilelia.Sage200.SalesOrder.Server
Public Class SOPOrderLinesView
    Inherits PersistentSOPOrderLinesView

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal connectionData As ConnectionData, ByVal metaDataType As Type)
        MyBase.New(connectionData, metaDataType)
    End Sub
End Class

Public Class SOPOrderLinesViews
    Inherits PersistentSOPOrderLinesViews

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Adding itself to the container hands the collection's lifetime to that container, which
    ''' disposes its components when it is disposed.
    ''' </summary>
    Public Sub New(ByVal container As IContainer)
        MyBase.New()
        container.Add(Me)
    End Sub

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overridable Overloads Property Item(ByVal index As Int32) As SOPOrderLinesView
        Get
            Return CType(MyBase.Item(index), SOPOrderLinesView)
        End Get
        Set(ByVal Value As SOPOrderLinesView)
            MyBase.Item(index) = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property Owner() As PersistentObject
        Get
            ' The owner is created on demand, so reading Owner never returns Nothing; on first
            ' read it is a blank SOPOrderLinesView.
            If Query.Owner Is Nothing Then
                Query.Owner = New SOPOrderLinesView
            End If
            Return Query.Owner
        End Get
        Set(ByVal Value As PersistentObject)
            ' Every assignment fails, so the owner stays the one created by the getter.
            Throw New ArgumentException("You are not allowed to change the Owner property of a collection")
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overridable Overloads ReadOnly Property First() As SOPOrderLinesView
        Get
            Return CType(MyBase.First, SOPOrderLinesView)
        End Get
    End Property
End Class
End Namespace
