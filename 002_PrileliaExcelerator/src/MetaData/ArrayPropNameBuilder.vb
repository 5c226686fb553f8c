' Holds the four parts of an array element's property name and converts them to and from one
' dotted string, Base.ArrayProp_Index.Property, the layout Utils.GetFullPropertyName builds from
' two expressions.
Namespace Prilelia.Excelerator.MetaData
Public Class ArrayPropNameBuilder
  Public Sub New(ByVal arrayIndex As Integer, ByVal propertyName As String, ByVal baseType As String, ByVal arrayPropertyName As String)
    Me.ArrayIndex = arrayIndex
    Me.PropertyName = propertyName
    Me.BaseType = baseType
    Me.ArrayPropertyName = arrayPropertyName
  End Sub
  Public Property ArrayIndex As Integer
  Public Property PropertyName As String
  Public Property BaseType As String
  Public Property ArrayPropertyName As String
  Public Property FullName As String
    Get
      Return String.Format("{0}.{1}_{2}.{3}", Me.BaseType, Me.ArrayPropertyName, Me.ArrayIndex, Me.PropertyName)
    End Get
    Set(value As String)
      ' Needs exactly three dot parts and a middle part with exactly one underscore:
      ' "Order.Lines_2.Qty" gives Order, Lines, 2, Qty. An extra dot or underscore throws, and a
      ' non-numeric index fails in CInt.
      Dim x() As String = value.Split(".")
      If x.Count < 3 Or x.Count > 3 Then
        Throw New Exception("Invalid array fullname " & value)
      End If
      Me.BaseType = x(0)
      Dim y() As String = x(1).Split("_")
      If y.Count < 2 Or y.Count > 2 Then
        Throw New Exception("Invalid array fullname array property" & value)
      End If
      Me.ArrayPropertyName = y(0)
      Me.ArrayIndex = CInt(y(1))
      Me.PropertyName = x(2)

    End Set
  End Property

  Public Sub New(fullName As String)
    Me.FullName = fullName
  End Sub

  Public Sub New()
  End Sub
End Class
End Namespace
