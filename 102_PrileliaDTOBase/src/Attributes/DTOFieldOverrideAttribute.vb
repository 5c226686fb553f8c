' Holds optional overrides for a field's description, length and flags. Each Nullable property
' left as Nothing means that setting is not overridden. Constructors fill only the values they are
' given, and flag overrides chosen by an OverrideType go through SetOverride.
Imports System.Runtime.Serialization


Namespace Attributes
<DataContract(Namespace:="http://www.dtoprovider.example")>
Public Class DTOFieldOverrideAttribute
    Inherits System.Attribute

    Public Property Description() As String = Nothing

    Public Property Length() As Nullable(Of Integer) = Nothing

    Public Property IsCompanyProperty() As Nullable(Of Boolean) = Nothing

    Public Property IsMandatory() As Nullable(Of Boolean) = Nothing

    Public Property IsReadOnly() As Nullable(Of Boolean) = Nothing

    Public Property IsHidden() As Nullable(Of Boolean) = Nothing

    Public Sub New(ByVal description As String)
        _Description = description
    End Sub
    Public Sub New(ByVal description As String, ByVal length As Integer)
        _Description = description
        _Length = New Nullable(Of Integer)(length)
    End Sub

    ''' <summary>
    ''' The description and length are set first, then one flag. For example, ("Qty", 5, IsHidden,
    ''' True) yields Length 5 and IsHidden True, and the other three flags stay Nothing.
    ''' </summary>
    Public Sub New(ByVal description As String, ByVal length As Integer, ByVal overrideType As OverrideType, ByVal newValue As Boolean)
        Me.New(description, length)
        SetOverride(overrideType, newValue)
    End Sub

    Public Sub New(ByVal overrideType As OverrideType, ByVal newValue As Boolean)
        SetOverride(overrideType, newValue)
    End Sub

    ''' <summary>
    ''' If both types are the same, the second value wins because it is applied last.
    ''' </summary>
    Public Sub New(ByVal overrideType1 As OverrideType, ByVal newValue1 As Boolean, ByVal overrideType2 As OverrideType, ByVal newValue2 As Boolean)
        SetOverride(overrideType1, newValue1)
        SetOverride(overrideType2, newValue2)
    End Sub

    ''' <summary>
    ''' An OverrideType outside these four cases leaves every flag unchanged.
    ''' </summary>
    Private Sub SetOverride(ByVal overrideType As OverrideType, ByVal newValue As Boolean)
        Select Case overrideType
            Case OverrideType.IsCompanyProperty
                IsCompanyProperty = newValue
            Case OverrideType.IsReadOnly
                IsReadOnly = newValue
            Case OverrideType.IsMandatory
                IsMandatory = newValue
            Case OverrideType.IsHidden
                IsHidden = newValue
        End Select
    End Sub

    ''' <summary>
    ''' Sets mandatory and read-only together; the other flags and the description stay Nothing.
    ''' </summary>
    Public Sub New(ByVal mandatoryData As Boolean, ByVal isReadOnly As Boolean)
        _IsMandatory = New Nullable(Of Boolean)(mandatoryData)
        _IsReadOnly = New Nullable(Of Boolean)(isReadOnly)
    End Sub
    Public Sub New(ByVal length As Integer)
        Me.Length = New Nullable(Of Integer)(length)
    End Sub
    Public Sub New()
    End Sub

End Class
End Namespace
