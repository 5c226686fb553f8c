Imports Prilelia.Excelerator.Shared.Controls

Namespace Prilelia.Excelerator.Shared.Forms
Public Class DateSelectionForm
    Inherits Prilelia.Excelerator.Forms.ExceleratorBaseForm
    Public Sub New()
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Delegates to the embedded date control, so the form keeps no confirmation state of its own.
    ''' </summary>
    Public ReadOnly Property IsOk As Boolean
        Get
            Return DateSelectionControl1.IsOk
        End Get
    End Property
    Public ReadOnly Property SelectedDate As Date
        Get
            Return DateSelectionControl1.SelectedDate
        End Get
    End Property
    ''' <summary>
    ''' Blocks until the dialog closes. Read SelectedDate only when this returns True.
    ''' </summary>
    Public Function ShowDateSelection() As Boolean
        ' Set before ShowDialog so the title is in place when the modal window appears.
        lblTitle.Text = "Select date"
        Me.ShowDialog()

        ' Read after ShowDialog returns, so it reflects the user's choice in the control.
        Return IsOk

    End Function
End Class
End Namespace
