' Turns a member-access lambda such as x => x.A.B into a dotted key and can also fill a
' MetaDataField during the same walk. GetMemberName passes the lambda body to SetMemberName.
' SetMemberName recurses from the outermost member inward and then prefixes both the key and the
' field's KeyRoot with the name of T. GetKey walks the chain the same way, but it returns the path
' without the type name and leaves every field untouched.
Option Explicit On

Imports System.Linq.Expressions
Imports System.Text
Imports Prilelia.API.Types.MetaData

Namespace MetaData

  Public Module Utils


    ''' <summary>
    ''' For x =&gt; x.A.B on a type named Order, this returns "Order.A.B", and the field ends with
    ''' Name "B" and KeyRoot "Order.A".
    ''' </summary>
    Public Function GetMemberName(Of T)(expression As Expression(Of Func(Of T, Object)), metaDataField As MetaDataField) As String
      Dim value As String = SetMemberName(expression.Body, metaDataField)
      Dim rootKey As String = GetType(T).Name
      If metaDataField IsNot Nothing Then
        If String.IsNullOrWhiteSpace(metaDataField.KeyRoot) Then
          metaDataField.KeyRoot = rootKey
        Else
          metaDataField.KeyRoot = rootKey & "." & metaDataField.KeyRoot
        End If
      End If
      Return rootKey & "." & value
    End Function


    Public Function SetMemberName(expression As Linq.Expressions.Expression, metadataField As MetaDataField) As String
      If TypeOf expression Is Linq.Expressions.MemberExpression Then
        Dim memberExpression = DirectCast(expression, Linq.Expressions.MemberExpression)
        ' Recursion continues only while the inner expression is itself a member access, so it
        ' stops at the lambda parameter and the parameter's name never enters the key.
        If memberExpression.Expression.NodeType = Linq.Expressions.ExpressionType.MemberAccess Then
          ' The outermost member is visited first, so it claims the field's Name, and each member
          ' visited after it is put in front in KeyRoot.
          SetMetaDataValues(memberExpression, metadataField)
          Return SetMemberName(memberExpression.Expression, metadataField) & "." & memberExpression.Member.Name
        End If
        SetMetaDataValues(memberExpression, metadataField)
        Return memberExpression.Member.Name
      ElseIf TypeOf expression Is Linq.Expressions.UnaryExpression Then
        Dim unaryExpression = DirectCast(expression, Linq.Expressions.UnaryExpression)
        ' Convert appears when the lambda boxes a value-type property to Object, so it is
        ' unwrapped; any other unary node is rejected.
        If unaryExpression.NodeType <> Linq.Expressions.ExpressionType.Convert Then
          Throw New Exception(String.Format("Cannot interpret member from {0}", expression))
        End If
        Return SetMemberName(unaryExpression.Operand, metadataField)
      End If
      ' A bare parameter, a method call, a constant or any other node type ends here.
      Throw New Exception(String.Format("Could not determine member from {0}", expression))
    End Function

    ''' <summary>
    ''' Builds the same path as SetMemberName without touching metadata or adding the type name, so
    ''' x =&gt; x.A.B yields "A.B".
    ''' </summary>
    Public Function GetKey(expression As Linq.Expressions.Expression) As String
      If TypeOf expression Is Linq.Expressions.MemberExpression Then
        Dim memberExpression = DirectCast(expression, Linq.Expressions.MemberExpression)
        If memberExpression.Expression.NodeType = Linq.Expressions.ExpressionType.MemberAccess Then
          Return GetKey(memberExpression.Expression) & "." & memberExpression.Member.Name
        End If
        Return memberExpression.Member.Name
      ElseIf TypeOf expression Is Linq.Expressions.UnaryExpression Then
        Dim unaryExpression = DirectCast(expression, Linq.Expressions.UnaryExpression)
        If unaryExpression.NodeType <> Linq.Expressions.ExpressionType.Convert Then
          Throw New Exception(String.Format("Cannot interpret member from {0}", expression))
        End If
        Return GetKey(unaryExpression.Operand)
      End If
      Throw New Exception(String.Format("Could not determine member from {0}", expression))
    End Function

    Private Sub SetMetaDataValues(expression As MemberExpression, metaDataField As MetaDataField)
      If metaDataField IsNot Nothing Then
        ' An empty Name marks the last key segment, which must be a property, because a field
        ' member would fail the PropertyInfo cast.
        If String.IsNullOrWhiteSpace(metaDataField.Name) Then
          metaDataField.Name = expression.Member.Name
          Dim memberType = DirectCast(expression.Member, Reflection.PropertyInfo).PropertyType
          ' Generic types map by their first type argument, so Nullable(Of Integer) maps as Int32,
          ' and an enum, nullable or not, maps as Enum.
          metaDataField.PropertyType = Types.Utils.PropertyToDataType(memberType)
        ElseIf String.IsNullOrWhiteSpace(metaDataField.KeyRoot) Then
          ' If the caller already set Name, even the last segment arrives here and becomes part of
          ' KeyRoot.
          metaDataField.KeyRoot = expression.Member.Name
        Else
          ' Members arrive from outermost to innermost, so visiting B and then A builds "A.B".
          metaDataField.KeyRoot = expression.Member.Name & "." & metaDataField.KeyRoot
        End If
      End If
    End Sub

  End Module

End Namespace
