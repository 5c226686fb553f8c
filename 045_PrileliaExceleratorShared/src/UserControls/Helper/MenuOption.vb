' Describes one menu entry: its caption, optional image or check box, header flag, tooltip and a
' callback that receives the entry itself.
Imports Prilelia.Wpf.Models

Namespace Prilelia.Excelerator.[Shared].UserControls.Helper
Public Class MenuOption
    Inherits BaseViewModel

    Public Property ShowImage As Boolean
    Public Property ImagePath As String
    Public Property ShowCheckBox As Boolean
    ''' <summary>
    ''' The active option is used to indicate which item is toggled on.
    ''' </summary>
    Private _isActive As Boolean
    ''' <summary>
    ''' Only IsActive raises a change notification, so it is the one property a bound view follows
    ''' after the entry is created.
    ''' </summary>
    Public Property IsActive As Boolean
        Get
            Return _isActive
        End Get
        Set(value As Boolean)
            _isActive = value
            OnPropertyChanged("IsActive")
        End Set
    End Property

    Public Property Title As String
    Public Property IsHeader As Boolean
    Public Property OnSelected As Action(Of MenuOption)

    Public Property TooltipText As String

End Class
End Namespace
