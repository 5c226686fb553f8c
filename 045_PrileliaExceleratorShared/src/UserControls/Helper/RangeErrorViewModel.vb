' Holds one validation error: a message and the name of the range it belongs to. DesignerViewModel
' compares that name with range names to flag or clear ranges in its tree.
Imports Prilelia.Wpf.Models

Namespace Prilelia.Excelerator.Shared.UserControls.Helper
Public Class RangeErrorViewModel
Inherits BaseViewModel

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Writes the fields directly, so no change notification is raised here. Later property sets go
    ''' through SetPropertyValue.
    ''' </summary>
    Public Sub New(errorDescription As String, range As String)
        _errorDescription = errorDescription
        _range = range
    End Sub

    Private _errorDescription As String
    Public Property ErrorDescription() As String
        Get
            Return _errorDescription
        End Get
        Set(ByVal value As String)
            MyBase.SetPropertyValue(value, _errorDescription, "ErrorDescription")
        End Set
    End Property

    Private _range As String
    Public Property Range() As String
        Get
            Return _range
        End Get
        Set(ByVal value As String)
            MyBase.SetPropertyValue(value, _range, "Range")
        End Set
    End Property
End Class
End Namespace
