' Provides a one-column drop-down over plain strings: on load, each string is wrapped in a
' StringWrapper so the grid can bind its Value property, and one text column is added whose width
' and heading come from overridable properties.
Imports C1.WPF.DataGrid

Namespace UserControls
Public Class ListDropDown
    Inherits WPFMultiColumnCombo(Of StringWrapper)
    ''' <summary>
    ''' This is only read in the Loaded handler, so it must be set before the control loads.
    ''' </summary>
    Public Property ItemsSource() As IEnumerable(Of String)

    Protected Overridable ReadOnly Property ColumnWidth() As Double
        Get
            Return 40
        End Get
    End Property

    ''' <summary>
    ''' Typed as Object, so a subclass may return any header content, not just text.
    ''' </summary>
    Protected Overridable ReadOnly Property ColumnHeading() As Object
        Get
            Return "Value"
        End Get
    End Property

    Private Sub ListDropDown_Loaded(sender As Object, e As EventArgs) Handles MyBase.Loaded
        Dim source As New List(Of StringWrapper)
        ' When ItemsSource is Nothing, the grid's source is left as it was, but the column is
        ' still added.
        If Not ItemsSource Is Nothing Then
            For Each nextItem In ItemsSource
                source.Add(New StringWrapper(nextItem))
            Next
            ColumnGrid.ItemsSource = source
        End If

        Dim property_ = GetType(StringWrapper).GetProperty(NameOf(StringWrapper.Value))
        Dim datagridTextColumn = New DataGridTextColumn(property_) With {
            .Width = New DataGridLength(ColumnWidth),
            .Header = ColumnHeading
        }
        Columns.Add(datagridTextColumn)

    End Sub
End Class

Public Class StringWrapper
    Public Property Value() As String

    Public Sub New(value As String)
        Me.Value = value
    End Sub
End Class
End Namespace
