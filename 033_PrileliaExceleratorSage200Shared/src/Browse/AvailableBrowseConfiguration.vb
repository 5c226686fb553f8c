' Keeps the browse fields in their own config file, read and written through the generic options
' service bound to a section type. The section holds one element, whose fields live in a single
' comma-separated attribute. AvailableFields converts that string to a list on read and back to a
' string on write, so callers work with lists while the file stores text. CopyFrom takes the
' element from another section object.
Imports System.Configuration
Imports Prilelia.Excelerator.Configuration

Namespace Prilelia.Excelerator.Sage200.Shared.Browse

    Public Class AvailableBrowseConfigurationService
        Inherits OptionsConfigurationService(Of BrowseFieldsSettingsSection)

        Public Sub New(sectionName As String)
            MyBase.New(sectionName)
        End Sub

        Protected Overrides ReadOnly Property ConfigFileName As String
            Get
                ' Name of the file the base service uses for this section.
                Return "BrowseFields.config"
            End Get
        End Property
    End Class

    Public Class BrowseFieldsElement
        Inherits ConfigurationElement

        Private Const FieldsAttributeName As String = "Fields"
        Public Property AvailableFields As List(Of String)
            Get
                Dim fieldList As List(Of String)

                ' A missing or blank attribute gives an empty list, not a list holding one empty
                ' string.
                If String.IsNullOrWhiteSpace(AdditionalFields) Then
                    fieldList = New List(Of String)()
                Else
                    ' Parts are split on commas without trimming, so "A, B" yields "A" and " B".
                    fieldList = AdditionalFields.Split(","c).ToList()
                End If

                Return fieldList
            End Get
            Set(ByVal value As List(Of String))
                ' Joins the list back, e.g. {"A","B"} becomes "A,B"; the getter builds a new list
                ' each time, so editing that list changes nothing unless it is assigned back here.
                AdditionalFields = String.Join(",", value)
            End Set
        End Property

        <ConfigurationProperty(FieldsAttributeName)>
        Public Property AdditionalFields As String
            Get
                Return CType(MyBase.Item(FieldsAttributeName), String)
            End Get
            Set(ByVal value As String)
                MyBase.Item(FieldsAttributeName) = value
            End Set
        End Property

    End Class

    Public Class BrowseFieldsSettingsSection
        Inherits ConfigurationSection
        Implements ICopyFromAble(Of BrowseFieldsSettingsSection)

        <ConfigurationProperty("SelectedFields")>
        Public Property SelectedFields As BrowseFieldsElement
            Get
                Return CType(MyBase.Item("SelectedFields"), BrowseFieldsElement)
            End Get
            Set(ByVal value As BrowseFieldsElement)
                MyBase.Item("SelectedFields") = value
            End Set
        End Property

        Public Sub CopyFrom(ByVal source As BrowseFieldsSettingsSection) Implements ICopyFromAble(Of BrowseFieldsSettingsSection).CopyFrom
            ' Assigns the source's element object itself rather than copying its attribute values.
            SelectedFields = source.SelectedFields
        End Sub

    End Class

End Namespace
