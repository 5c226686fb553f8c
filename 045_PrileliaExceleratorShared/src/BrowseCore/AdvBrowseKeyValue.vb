Imports Prilelia.Excelerator.Shared.Forms

Namespace Prilelia.Excelerator.Shared.BrowseCore
    ''' <summary>
    ''' Two-column browse that shows a key and its description. The key is the primary value.
    ''' </summary>
    Public MustInherit Class AdvBrowseKeyValue
        Inherits SimpleBrowseKeyValue

        ''' <summary>
        ''' Default widths in pixels and the default heading, read through the overridable
        ''' properties below; OverrideWidth reads the first width through its property but the
        ''' second straight from its field.
        ''' </summary>
        Private _FirstColumnWidth As Integer = 80
        Private _SecondColumnHeading As String = "Description"
        Private _SecondColumnWidth As Integer = 150
        Private _IsMultiSelectionAllowed As Boolean
        ''' <summary>
        ''' Starts as True, and nothing in this class changes it, so the property below returns True
        ''' unless a subclass overrides it.
        ''' </summary>
        Private _SupportsV2FilterAnticipation As Boolean = True

        ''' <summary>
        ''' Single selection by default. Subclasses may enable multi-selection.
        ''' </summary>
        Protected Sub New()
            IsMultiSelectionAllowed = False
        End Sub

        ''' <summary>
        ''' Builds exactly two columns in fixed order, key first and description second. Each
        ''' heading and width comes from an overridable property, so a subclass changes the layout
        ''' without replacing this method.
        ''' </summary>
        Protected Overrides Sub ConfigureBrowse()
            Dim columns As List(Of ColumnDetails) = New List(Of ColumnDetails)
            columns.Add(ColumnFactory.Create(FirstColumnHeading, Function(x As BrowseKeyValueDTO) x.Key, FirstColumnWidth))
            columns.Add(ColumnFactory.Create(SecondColumnHeading, Function(x As BrowseKeyValueDTO) x.Description, SecondColumnWidth))

            ' The same column list is handed to ItemSource together with the caption taken from
            ' the subclass.
            ItemSource.PropertiesToDisplay = columns
            ItemSource.Caption = BrowseCaption
            ItemSource.PropertiesToDisplay = columns
        End Sub

        ''' <summary>
        ''' Each concrete browse must supply its caption and the heading of the key column; the
        ''' second heading has a default.
        ''' </summary>
        Protected MustOverride ReadOnly Property BrowseCaption() As String
        Protected MustOverride ReadOnly Property FirstColumnHeading() As String

        Protected Overridable ReadOnly Property FirstColumnWidth() As Integer
            Get
                Return _FirstColumnWidth
            End Get
        End Property

        Protected Overridable ReadOnly Property SecondColumnHeading() As String
            Get
                Return _SecondColumnHeading
            End Get
        End Property

        Protected Overridable ReadOnly Property SecondColumnWidth() As Integer
            Get
                Return _SecondColumnWidth
            End Get
        End Property


        ''' <summary>
        ''' Backed by a plain field that the constructor sets to False, so a subclass can switch
        ''' multi-selection on after construction.
        ''' </summary>
        Protected Overrides Property IsMultiSelectionAllowed As Boolean
            Get
                Return _IsMultiSelectionAllowed
            End Get
            Set(ByVal value As Boolean)
                _IsMultiSelectionAllowed = value
            End Set
        End Property

        ''' <summary>
        ''' Reads the field, not SecondColumnWidth, so overriding that property does not widen the
        ''' form. With the defaults: 80 + 150 + 150 = 380.
        ''' </summary>
        Protected Overrides ReadOnly Property OverrideWidth As Integer
            Get
                Return FirstColumnWidth + _SecondColumnWidth + 150
            End Get
        End Property

        Protected Overrides ReadOnly Property OverrideHeight As Integer
            Get

                ' 40 per row plus 160, never below 300. For example, 3 rows give 280, which
                ' becomes 300, and 5 rows give 360.
                Dim height As Integer = (ValueList.Count * 40) + 160
                ' Math.Max keeps the form at least 300 high when the list is short or empty; an
                ' empty list gives 160, which becomes 300.
                Return Math.Max(height, 300)

            End Get
        End Property

        Protected Overrides ReadOnly Property SupportsV2FilterAnticipation() As Boolean
            Get
                Return _SupportsV2FilterAnticipation
            End Get
        End Property

        ''' <summary>
        ''' Returns the key, the same value the first column shows, as the primary value of a row.
        ''' </summary>
        Protected Overrides Function PrimaryColumnValue(dto As BrowseKeyValueDTO) As String
            Return dto.Key
        End Function


    End Class
End Namespace
