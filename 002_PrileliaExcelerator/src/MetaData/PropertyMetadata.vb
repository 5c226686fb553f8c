' Holds a property name, a length and a description as a mutable record; the constructor fills all
' three, and each can be changed afterwards.
Namespace Prilelia.Excelerator.MetaData
Public Class PropertyMetadata
    Private _propertyName As String
    Public Property PropertyName() As String
        Get
            Return _propertyName
        End Get
        Set(ByVal value As String)
            _propertyName = value
        End Set
    End Property

    Private _length As Integer
    Public Property Length() As Integer
        Get
            Return _length
        End Get
        Set(ByVal value As Integer)
            _length = value
        End Set
    End Property

    Private _description As String
    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    ''' <summary>
    ''' Assigns the backing fields directly with no checks, so a Nothing name or a negative length
    ''' is stored as given.
    ''' </summary>
    Public Sub New(propertyName As String, length As Integer, description As String)
        _propertyName = propertyName
        _length = length
        _description = description
    End Sub


End Class
End Namespace
