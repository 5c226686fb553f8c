' Abstract base for a browse that keeps a browse form factory, the current browse form and a list
' of item sources for derived classes. Each derived class must supply ConfigureBrowse and
' SetDataSources, which are expected to build on this shared state.
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Excelerator.Shared.Interfaces

Namespace Prilelia.Excelerator.Shared.BrowseCore

Public MustInherit Class BrowseDataBase
    Inherits BrowseBase

    #Region " Declarations "

    Private _BrowseFormFactory As IBrowseFormFactory
    Private _BrowseForm As IBrowseForm
    ''' <summary>
    ''' Created once with the object and never replaced, so Itemsources always returns this same
    ''' list and callers change only its contents.
    ''' </summary>
    Private _itemsources As List(Of IItemSource) = New List(Of IItemSource)

#End Region

#Region " Constructor "

    #End Region

#Region " Properties "

    Public Property BrowseFormFactory() As IBrowseFormFactory
        Get
            Return Me._BrowseFormFactory
        End Get
        Set(ByVal value As IBrowseFormFactory)
            Me._BrowseFormFactory = value
        End Set
    End Property

    Protected Property BrowseForm() As IBrowseForm
        Get
            Return Me._BrowseForm
        End Get
        Set(ByVal value As IBrowseForm)
            Me._BrowseForm = value
        End Set
    End Property

    Protected ReadOnly Property Itemsources() As List(Of IItemSource)
        Get
            Return _itemsources
        End Get
    End Property

#End Region

#Region " Methods "

    Protected MustOverride Sub ConfigureBrowse()
    Protected MustOverride Sub SetDataSources()

    #End Region

    ''' <summary>
    ''' Returns obj.ToString, or String.Empty when obj is Nothing, so callers never receive Nothing.
    ''' </summary>
    Protected Function NullStringObject(ByVal obj As Object) As String
        If obj IsNot Nothing Then
            Return obj.ToString
        End If
        Return String.Empty
    End Function

End Class
End Namespace
