' Turns lambdas such as Function(c As Customer) c.Address.City into name strings by walking the
' expression tree instead of parsing text. GetFullPropertyName prefixes the member path with the
' short type name, giving Customer.Address.City. The array form gives Order.Lines_2.Qty, the
' layout ArrayPropNameBuilder parses.
Imports System.Linq.Expressions
Imports System.Reflection
Namespace Prilelia.Excelerator.MetaData
  Public Module Utils

    ''' <summary>
    ''' Instead of string parsing the full property name, we'll use reflection to return the property name
    ''' </summary>
    Public Function GetFullPropertyName(Of T)(ByVal expression As System.Linq.Expressions.Expression(Of Func(Of T, Object))) As String
      Dim body As Expression
      body = expression.Body
      Return GetType(T).Name & "." & GetMemberName(body)
    End Function

    Public Function GetFullPropertyName(Of TArray, TItem)(ByVal exprArray As System.Linq.Expressions.Expression(Of Func(Of TArray, Object)),
                                                          ByVal exprItem As System.Linq.Expressions.Expression(Of Func(Of TItem, Object)),
                                                          ByVal arrayIndex As Integer) As String
      Dim bodyArray As Expression
      Dim bodyItem As Expression
      bodyArray = exprArray.Body
      bodyItem = exprItem.Body
      Return String.Format("{0}.{1}_{2}.{3}", GetType(TArray).Name, GetMemberName(bodyArray), arrayIndex, GetMemberName(bodyItem))
    End Function

    Public Function GetMemberName(Of T)(ByVal expression As System.Linq.Expressions.Expression(Of Func(Of T, Object))) As String
      Return GetMemberName(expression.Body)
    End Function

    Public Function GetMemberName(ByVal expression As Expression) As String
      If TypeOf expression Is MemberExpression Then
        Dim memberExpression As MemberExpression = DirectCast(expression, MemberExpression)
        ' Nested member access recurses so each level adds a dotted segment; the chain stops at
        ' the lambda parameter.
        If memberExpression.Expression.NodeType = ExpressionType.MemberAccess Then
          Return GetMemberName(memberExpression.Expression) & "." & Convert.ToString(memberExpression.Member.Name)
        End If
        Return memberExpression.Member.Name
      End If

      If TypeOf expression Is UnaryExpression Then
        Dim unaryExpression As UnaryExpression = DirectCast(expression, UnaryExpression)
        ' Func(Of T, Object) wraps value-type properties in a Convert node, e.g. c.Age as Integer.
        ' That wrapper is stripped, and any other unary node throws.
        If unaryExpression.NodeType <> ExpressionType.Convert Then
          Throw New Exception(String.Format("Cannot interpret member from {0}", expression))
        End If

        Return GetMemberName(unaryExpression.Operand)
      End If

      ' Method calls, constants and other shapes have no single member and are rejected.
      Throw New Exception(String.Format("Could not determine member from {0}", expression))
    End Function


  End Module
End Namespace
