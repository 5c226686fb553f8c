' A drop-down whose header is an editable text box and whose body is a filterable grid of T items.
' Typing opens the drop-down and applies the text as a full-text search filter on the grid.
' Picking a row writes its display value back into the text box, closes the drop-down and raises
' SelectionChanged with the item. The _doSearch flag stops text set in code from refiltering the
' grid. Derived classes supply the columns and DisplayMember.
#Region " Imports "

Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis
Imports System.Linq.Expressions
Imports System.Reflection

Imports C1.WPF
Imports C1.WPF.DataGrid
Imports C1.WPF.DataGrid.Filters
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports C1.WPF.TextBoxAutoComplete

#End Region ' Imports

Namespace Prilelia.Excelerator

    ''' <summary>
    ''' T must have a public property with the display member's name, because the value is read by
    ''' reflection on GetType(T) and not on the item's runtime type.
    ''' </summary>
    Public Class WPFMultiColumnCombo(Of T)
        Inherits C1DropDown
#Region " Delegates "

        Public Delegate Sub SelectionChangedEventHandler(sender As Object, e As WPFMultiColumnComboSelectionChangedEventArgs)

        Public Event SelectionChanged As SelectionChangedEventHandler
#End Region ' Delegates

#Region " Private Fields "


        Protected WithEvents ColumnGrid As C1DataGrid

        Private WithEvents _txtKey As New C1TextBoxBase() With {
            .Name = "HeaderText",
            .BorderBrush = Brushes.DarkGray,
            .BorderThickness = New Thickness(1, 1, 1, 1),
            .HorizontalAlignment = HorizontalAlignment.Stretch,
            .IsReadOnly = False
        }

        ''' <summary>
        ''' While False, a text change neither opens the drop-down nor filters. Callers save the old
        ''' value, clear the flag, set the text, then restore the flag.
        ''' </summary>
        Private _doSearch As Boolean = True

        Private _DisplayMember As String

#End Region ' Private Fields

        Sub New()
            MyBase.new()
            Me.Header = _txtKey
            ' Users can filter rows and select one row at a time, but cannot add or edit rows;
            ' only column headers are shown.
            ColumnGrid = New C1DataGrid() With {.Name = "ColumnGrid",
                .AutoGenerateColumns = False,
                .SelectionMode = C1.WPF.DataGrid.DataGridSelectionMode.SingleRow,
                .RowHeight = C1.WPF.DataGrid.DataGridLength.Auto,
                .CanUserAddRows = False,
                .CanUserEditRows = False,
                .CanUserFilter = True,
                .IsReadOnly = False,
                .HeadersVisibility = DataGridHeadersVisibility.Column
               }

            DropDownDirection = DropDownDirection.ForceBelow

            Me.AutoClose = True
            Me.HorizontalAlignment = HorizontalAlignment.Left

            _txtKey.VerticalContentAlignment = VerticalAlignment.Center
            MyBase.Content = ColumnGrid
            Dim SearchBehaviour As New C1FullTextSearchBehavior()
            ' Attaching the behaviour here lets OnTextChanged later fetch it with
            ' GetFullTextSearchBehavior and set its Filter.
            C1FullTextSearchBehavior.SetFullTextSearchBehavior(ColumnGrid, SearchBehaviour)
        End Sub

#Region " Methods "

        ''' <summary>
        ''' Shows defaultText without opening or filtering. For example, SetDefault("ABC") leaves
        ''' the grid unfiltered.
        ''' </summary>
        Public Sub SetDefault(defaultText As String)
            Dim tmpDoSearch As Boolean = _doSearch
            _doSearch = False
            _txtKey.Text = defaultText
            _doSearch = tmpDoSearch
        End Sub

        Public ReadOnly Property SelectedValue As String
            Get
                ' Trailing spaces are dropped and leading ones kept, so "AB  " yields "AB".
                Return _txtKey.Text.TrimEnd
            End Get
        End Property

        Private Sub OnTextChanged(sender As Object, e As TextChangedEventArgs) Handles _txtKey.TextChanged
            ' Each user edit reopens the drop-down and replaces the filter with the whole current
            ' text. A suppressed change instead sets the flag back to True, so only that one
            ' change is skipped.
            If _doSearch Then
                Me.IsDropDownOpen = True
                Dim SearchBehaviour As C1FullTextSearchBehavior = C1FullTextSearchBehavior.GetFullTextSearchBehavior(ColumnGrid)
                SearchBehaviour.Filter = _txtKey.Text
            Else
                ' Still in the combo box press
                _doSearch = True
            End If

        End Sub

        Protected Overridable Sub ColumnGrid_SelectionChanged(sender As Object, e As DataGridSelectionChangedEventArgs) Handles ColumnGrid.SelectionChanged
            ' Without a DisplayMember, the first column's binding path is used; a text column
            ' bound to Code gives "Code". A non-text first column leaves it empty, and with no
            ' columns this throws even for an empty selection.
            Dim DisplayProp As String = DisplayMember
            If String.IsNullOrWhiteSpace(DisplayProp) Then
                If Columns.Count > 0 Then
                    Dim c1Column As C1.WPF.DataGrid.DataGridTextColumn = TryCast(Columns(0), C1.WPF.DataGrid.DataGridTextColumn)
                    If c1Column IsNot Nothing Then
                        DisplayProp = c1Column.Binding.Path.Path
                    End If
                Else
                    Throw New SystemException("No columns defined")
                End If
            End If
            ' Only a selection that adds rows acts; one that only removes rows changes nothing.
            If e.AddedRanges.Count > 0 Then

                Dim value As Object = ColumnGrid.SelectedItem
                If value IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(DisplayProp) Then
                    ' The display value is converted to String and written with _doSearch off, so
                    ' the grid is not refiltered down to the chosen text.
                    Dim strVal As String = CType(GetType(T).GetProperty(DisplayProp).GetValue(value, Nothing), String)
                    Dim tmpDoSearch As Boolean = _doSearch
                    _doSearch = False
                    _txtKey.Text = strVal
                    _doSearch = tmpDoSearch
                End If
                Me.IsDropDownOpen = False

                Dim selectedEventArgs As New WPFMultiColumnComboSelectionChangedEventArgs()
                ' The event item comes from the first added row, cast to T, and the event is
                ' raised after the drop-down has closed.
                selectedEventArgs.SelectedItem = CType(e.AddedRanges(0).Rows(0).DataItem, T)

                RaiseEvent SelectionChanged(Me, selectedEventArgs)
            End If

        End Sub

#End Region ' Methods

#Region " Public Properties "

        ''' <summary>
        ''' Protected, so only derived classes choose which property of T fills the text box.
        ''' </summary>
        Protected Property DisplayMember As String
            Get
                Return _DisplayMember
            End Get
            Set(value As String)
                _DisplayMember = value
            End Set
        End Property

        Protected ReadOnly Property Columns As DataGridColumnCollection
            Get
                Return ColumnGrid.Columns
            End Get
        End Property

        ''' <summary>
        ''' Passes straight through to the grid, so setting it replaces the rows shown.
        ''' </summary>
        Public Property ItemsSource As System.Collections.IEnumerable
            Get
                Return ColumnGrid.ItemsSource
            End Get
            Set(value As IEnumerable)
                ColumnGrid.ItemsSource = value
            End Set
        End Property

#End Region ' Public Properties

    End Class

    ''' <summary>
    ''' Carries the picked item typed as Object. It holds a T, so handlers cast it back.
    ''' </summary>
    Public Class WPFMultiColumnComboSelectionChangedEventArgs
        Inherits EventArgs

#Region " Private Fields "

        Private _SelectedItem As Object

#End Region ' Private Fields

#Region " Public Properties "

        Public Property SelectedItem As Object
            Get
                Return _SelectedItem

            End Get
            Set(value As Object)
                _SelectedItem = value

            End Set
        End Property

#End Region ' Public Properties

    End Class

End Namespace
