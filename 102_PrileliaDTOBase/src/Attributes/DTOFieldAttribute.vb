' Describes a DTO field with a description, a Short length, special properties and a company flag,
' each held in a plain backing field. Every constructor except the empty one funnels into the
' three-argument form, so any length or special properties left out default to zero.
Imports System.Runtime.Serialization

Namespace Attributes
<DataContract(Namespace:="http://www.dtoprovider.example")>
Public Class DTOFieldAttribute
    Inherits Attribute

    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    Private _Length As Short
    Public Property Length() As Short
        Get
            Return _Length
        End Get
        Set(ByVal value As Short)
            _Length = value
        End Set
    End Property

    Private _SpecialProperties As SpecialProperties
    Public Property SpecialProperties() As SpecialProperties
        Get
            Return _SpecialProperties
        End Get
        Set(ByVal value As SpecialProperties)
            _SpecialProperties = value
        End Set
    End Property

    ''' <summary>
    ''' No constructor sets this, so it stays False unless it is assigned through the setter or a
    ''' named attribute argument.
    ''' </summary>
    Private _IsCompanyProperty As Boolean
    Public Property IsCompanyProperty() As Boolean
        Get
            Return _IsCompanyProperty
        End Get
        Set(ByVal value As Boolean)
            _IsCompanyProperty = value
        End Set
    End Property

    Public Sub New()
    End Sub
    Public Sub New(ByVal description As String)
        ' Passing zero for both leaves Length at 0 and SpecialProperties at its zero value.
        Me.New(description, 0, 0)
    End Sub
    Public Sub New(ByVal description As String, ByVal specialProperties As SpecialProperties)
        Me.New(description, 0, specialProperties)
    End Sub
    Public Sub New(ByVal description As String, ByVal length As Short)
        Me.New(description, length, 0)
    End Sub
    ''' <summary>
    ''' CShort throws an OverflowException for a length outside the Short range, such as 40000,
    ''' while overflow checking is on.
    ''' </summary>
    Public Sub New(ByVal description As String, ByVal length As Integer)
        Me.New(description, CShort(length), 0)
    End Sub
    ''' <summary>
    ''' IsCompanyProperty is not touched here and keeps its current value.
    ''' </summary>
    Public Sub New(ByVal description As String, ByVal length As Short, ByVal specialProperties As SpecialProperties)
        Me.Description = description
        Me.Length = length
        Me.SpecialProperties = specialProperties
    End Sub

End Class
End Namespace
