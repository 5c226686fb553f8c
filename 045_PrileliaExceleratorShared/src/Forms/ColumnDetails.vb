' Describes one grid column: its heading, the data property it shows, a width with a width type,
' and an alignment. Every constructor chains into the caption-and-property one, which sets a
' DefaultType width. Setting ColumnWidth switches the width type to Pixel, and SetColumnWidthType
' can then override it fluently.
Namespace Prilelia.Excelerator.Shared.Forms

    Public Class ColumnDetails




        Public Sub New()
            ColumnWidthType = DataGridUnitType.DefaultType
        End Sub

        ''' <summary>
        ''' Define the column and the default caption to be used
        ''' </summary>
        Sub New(ByVal boundProperty As String)
            ' The property name doubles as the heading, so New ColumnDetails("Amount") sets both
            ' Caption and BoundProperty to "Amount".
            Me.New(boundProperty, boundProperty)
        End Sub

        ''' <summary>
        ''' Define the column heading (caption) and the column that contains the data 
        ''' </summary>
        Sub New(caption As String, boundProperty As String)
            ColumnWidthType = DataGridUnitType.DefaultType
            Me.Caption = caption
            Me.BoundProperty = boundProperty
        End Sub

        Sub New(caption As String, boundProperty As String, columnWidth As Integer)
            Me.New(caption, boundProperty)
            Me.ColumnWidth = columnWidth
        End Sub


        Sub New(caption As String, boundProperty As String, alignment As System.Windows.HorizontalAlignment)
            ' The width of 0 still goes through the ColumnWidth setter in the chain, so this
            ' column ends up with width type Pixel and width 0.
            Me.New(caption, boundProperty, 0, alignment)

        End Sub

        Sub New(caption As String, boundProperty As String, columnWidth As Integer, alignment As System.Windows.HorizontalAlignment)
            Me.New(caption, boundProperty, columnWidth)
            ' WPF numbers Center 1 and Right 2, while Windows Forms numbers Right 1 and Center 2,
            ' so a plain cast would swap them. Left is 0 in both, which is why the Else branch
            ' casts.
            Select Case alignment
                Case System.Windows.HorizontalAlignment.Center
                    Me.Alignment = System.Windows.Forms.HorizontalAlignment.Center
                Case System.Windows.HorizontalAlignment.Right
                    Me.Alignment = System.Windows.Forms.HorizontalAlignment.Right
                Case Else
                    Me.Alignment = CType(alignment, System.Windows.Forms.HorizontalAlignment)
            End Select
        End Sub

        Public Property Caption As String

        Public Property BoundProperty As String

        Public Enum DataGridUnitType
            DefaultType
            Auto
            Star
            Pixel
        End Enum

        Private _columnWidth As Integer
        Public Property ColumnWidthType As DataGridUnitType

        Public Function SetColumnWidthType(ByVal type As DataGridUnitType) As ColumnDetails
            ColumnWidthType = type
            Return Me
        End Function

        Public Property ColumnWidth As Integer
            Get
                Return _columnWidth
            End Get
            Set(ByVal value As Integer)
                _columnWidth = value
                ' Any width assignment resets the type to Pixel, so call SetColumnWidthType after
                ' setting the width, not before.
                ColumnWidthType = DataGridUnitType.Pixel
            End Set
        End Property


        Public Property Alignment As System.Windows.Forms.HorizontalAlignment



        Friend Property Index As Integer

    End Class
End Namespace
