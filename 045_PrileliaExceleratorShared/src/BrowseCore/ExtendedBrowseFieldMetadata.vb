' Tree node that is either a category grouping child nodes or a wrapper around one field's
' BrowseMetadata. Name and FriendlyName come from the Category string or from the metadata,
' depending on IsCategory. Of the properties here, only IsItemSelected raises change notification.
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.Wpf.Models

Namespace Prilelia.Excelerator.[Shared].BrowseCore
    Public Class ExtendedBrowseFieldMetadata
        Inherits BaseViewModel

        Public Property FieldMetaData As BrowseMetadata
        Public Property IsVisible As Boolean
        Public Property IsEnable As Boolean

        ''' <summary>
        ''' Category nodes hold no FieldMetaData, so reading it there would throw; IsCategory routes
        ''' them to Category instead.
        ''' </summary>
        Public ReadOnly Property Name As String
            Get
                If IsCategory Then
                    Return Category
                Else
                    Return FieldMetaData.Name
                End If
            End Get
        End Property

        Public ReadOnly Property FriendlyName As String
            Get
                If IsCategory Then
                    Return Category
                Else
                    Return FieldMetaData.FriendlyName
                End If
            End Get
        End Property

        Public Sub New(ByVal categoryName As String)
            Children = New List(Of ExtendedBrowseFieldMetadata)
            IsCategory = True
            Category = categoryName
            FieldMetaData = Nothing
            IsVisible = True
        End Sub

        Public Sub New(ByVal metaData As BrowseMetadata)
            Children = New List(Of ExtendedBrowseFieldMetadata)
            FieldMetaData = metaData
            ' Mandatory fields start visible and locked, optional ones hidden and editable:
            ' IsMandatory False gives IsVisible False and IsEnable True.
            IsVisible = metaData.IsMandatory
            IsEnable = Not metaData.IsMandatory
        End Sub

        Public Property Children As List(Of ExtendedBrowseFieldMetadata)
        Public Property IsCategory As Boolean
        Public Property Category As String

        Private _isSelected As Boolean

        Public Property IsItemSelected As Boolean
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                _isSelected = value
                OnPropertyChanged("IsItemSelected")
            End Set
        End Property

    End Class
End Namespace
