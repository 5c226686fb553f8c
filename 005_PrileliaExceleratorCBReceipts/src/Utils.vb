' Turns lambda expressions into member-name strings by walking the expression tree. A member
' access yields its name, and a chain of accesses is joined with dots. A Convert node, which
' appears when a value-type member is boxed to Object, is unwrapped, and any other shape throws.
' PropertyName does this through shared methods with the type given per call, while PropertyName2
' fixes the type through its class parameter.
Imports System.Linq.Expressions

''' <summary>
''' Extracts the field or property name from the given expression.
''' </summary>
Friend Class PropertyName

    ''' <summary>
    ''' Because the lambda returns Object, a value-type member arrives wrapped in a Convert node,
    ''' which GetMemberName unwraps.
    ''' </summary>
    Public Shared Function [For](Of t)(ByVal expression As Expression(Of Func(Of t, Object))) As String
        Return GetMemberName(expression.Body)
    End Function

    Public Shared Function [For](ByVal expression As Expression(Of Func(Of Object))) As String
        Return GetMemberName(expression.Body)
    End Function

    ''' <summary>
    ''' Trace for x =&gt; x.Address.City: the outer node is City, whose inner node is the member
    ''' access Address, so recursion returns "Address" and then "Address.City". The parameter x is
    ''' not a member access, so recursion stops there.
    ''' </summary>
    Public Shared Function GetMemberName(ByVal expression As Expression) As String
        If TypeOf expression Is MemberExpression Then
            Dim memberExp = DirectCast(expression, MemberExpression)

            If memberExp.Expression.NodeType = ExpressionType.MemberAccess Then
                Return String.Concat(GetMemberName(memberExp.Expression), ".", Convert.ToString(memberExp.Member.Name))
            End If

            Return memberExp.Member.Name
        End If

        If TypeOf expression Is UnaryExpression Then
            Dim unaryExp = DirectCast(expression, UnaryExpression)
            Dim unaryExpressionType As ExpressionType = unaryExp.NodeType

            ' Only Convert is unwrapped, and other unary kinds such as negation are rejected.
            If unaryExpressionType <> ExpressionType.Convert Then
                Throw New Exception(String.Format("Cannot interpret member from {0}", expression))
            End If

            Return GetMemberName(unaryExp.Operand)
        End If

        ' Method calls, constants, bare parameters and other node kinds end here.
        Throw New Exception(String.Format("Could not determine member from {0}", expression))
    End Function
End Class
''' <summary>
''' Extracts the field or property name from the given expression.
''' </summary>
Friend Class PropertyName2(Of T)
    ''' <summary>
    ''' The lambda parameter is typed by the class's T rather than by a method type argument.
    ''' </summary>
    Public Function [For](ByVal expression As Expression(Of Func(Of T, Object))) As String
        Dim body As Expression = expression.Body
        Return GetMemberName(body)
    End Function

    Public Function [For](ByVal expression As Expression(Of Func(Of Object))) As String
        Dim body As Expression = expression.Body
        Return GetMemberName(body)
    End Function
    ''' <summary>
    ''' This mirrors PropertyName.GetMemberName step by step, so a rule changed in one must be
    ''' changed in both.
    ''' </summary>
    Public Function GetMemberName(ByVal expression As Expression) As String
        If TypeOf expression Is MemberExpression Then
            Dim memberExp = DirectCast(expression, MemberExpression)

            If memberExp.Expression.NodeType = ExpressionType.MemberAccess Then
                Return String.Concat(GetMemberName(memberExp.Expression), ".", Convert.ToString(memberExp.Member.Name))
            End If

            Return memberExp.Member.Name
        End If

        If TypeOf expression Is UnaryExpression Then
            Dim unaryExp = DirectCast(expression, UnaryExpression)
            Dim unaryExpressionType As ExpressionType = unaryExp.NodeType

            If unaryExpressionType <> ExpressionType.Convert Then
                Throw New Exception(String.Format("Cannot interpret member from {0}", expression))
            End If

            Return GetMemberName(unaryExp.Operand)
        End If

        Throw New Exception(String.Format("Could not determine member from {0}", expression))
    End Function

End Class
