/*
 * Turns member-access lambdas into dotted name strings and builds new lambdas that read a property
 * from an existing lambda's result. GetMemberName does the recursive walk that the other name
 * methods rely on. The CreateExpression overloads use it to resolve a member given as a lambda.
 */
using System;
using System.Linq.Expressions;
using System.Reflection;

namespace Prilelia.Excelerator.Types.MetaData
{
    public static class ExUtils
    {
        public static string GetFullPropertyName<T>(Expression<Func<T, object>> expression)
        {
            var body = expression.Body;
            return typeof(T).Name + "." + GetMemberName(body);
        }

        public static string GetFullPropertyName<TArray, TItem>(Expression<Func<TArray, object>> exprArray,
            Expression<Func<TItem, object>> exprItem, int arrayIndex)
        {
            var exprArrayBody = exprArray.Body;
            var exprItemBody = exprItem.Body;
            // Produces the same Type.Array_Index.Member form as ArrayPropNameBuilder.FullName;
            // Order, Lines, 2 and Qty give "Order.Lines_2.Qty".
            return string.Format("{0}.{1}_{2}.{3}", typeof(TArray).Name, GetMemberName(exprArrayBody),
                arrayIndex.ToString(), GetMemberName(exprItemBody));
        }

        public static string GetMemberName<T>(Expression<Func<T, object>> expression)
        {
            return GetMemberName(expression.Body);
        }

        public static string GetMemberName(Expression expression)
        {
            if (expression is MemberExpression)
            {
                // Reference type property or field
                var memberExpression = (MemberExpression) expression;

                // Walks a chain of member accesses towards the parameter, so x => x.Customer.Name
                // yields "Customer.Name"; the walk stops once the inner expression is no longer a
                // member access.
                if (memberExpression.Expression.NodeType == ExpressionType.MemberAccess)
                    return GetMemberName(memberExpression.Expression) + "." +
                           Convert.ToString(memberExpression.Member.Name);
                return memberExpression.Member.Name;
            }

            if (expression is UnaryExpression)
            {
                // Property, field of method returning value type
                var unaryExpression = (UnaryExpression) expression;
                // A Func<T, object> lambda wraps a value-type member in a Convert node for boxing,
                // so only that node is unwrapped; any other unary node throws.
                if (unaryExpression.NodeType != ExpressionType.Convert)
                    throw new Exception(string.Format("Cannot interpret member from {0}", expression));

                return GetMemberName(unaryExpression.Operand);
            }

            throw new Exception(string.Format("Could not determine member from {0}", expression));
        }

        public static Expression<Func<TDetail, object>> CreateExpression<TDetail, TElement>(
            Expression<Func<TDetail, object>> expr, Expression<Func<TElement, object>> memNameExp)
        {
            var memName = GetMemberName<TElement>(memNameExp);
            return CreateExpression<TDetail, TElement>(expr, memName);
        }

        public static Expression<Func<TDetail, object>> CreateExpression<TDetail, TElement>(
            Expression<Func<TDetail, object>> expr, string memName)
        {
            // memName must name a public property of TElement, and the body of expr must produce a
            // value that has that property.
            PropertyInfo property = typeof(TElement).GetProperty(memName);
            var body = expr.Body;

            // The boxing Convert is removed so the property is read on the unboxed value, and the
            // result is then boxed again; for example, d => d.Line with "Qty" becomes d =>
            // (object)d.Line.Qty, keeping the original parameters.
            if (body is UnaryExpression)
            {
                var unaryExpression = (UnaryExpression) expr.Body;
                if (unaryExpression.NodeType != ExpressionType.Convert)
                    throw new Exception(string.Format("Cannot interpret member from {0}", body));

                return Expression.Lambda<Func<TDetail, object>>(
                    Expression.Convert(Expression.Property(unaryExpression.Operand, property), typeof(object)),
                    expr.Parameters);
            }

            return Expression.Lambda<Func<TDetail, object>>(
                Expression.Convert(Expression.Property(expr.Body, property), typeof(object)),
                expr.Parameters);
        }
    }
}
