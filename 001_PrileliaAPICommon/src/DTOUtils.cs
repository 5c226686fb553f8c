/*
 * Turns member-access lambdas into dotted property paths, and builds new lambdas that extend such
 * a path by one property. GetMemberName walks a lambda body from its last member back toward the
 * parameter, unwrapping the Convert node that boxes a value-type member to object. The
 * GetFullPropertyName overloads prefix the type name and, for collections, an index.
 * CreateExpression builds bodies in the same shape, so its results can be passed back to
 * GetMemberName.
 */
using System;
using System.Linq.Expressions;
using System.Reflection;

namespace Prilelia.API.Common
{
    public static class DTOUtils
    {
        public static string GetFullPropertyName<T>(Expression<Func<T, object>> expression)
        {
            var bdy = expression.Body;
            // For Order and x => x.Rule.Name this gives "Order.Rule.Name".
            return typeof(T).Name + "." + GetMemberName(bdy);
        }

        public static string GetFullPropertyName<TArray, TItem>(Expression<Func<TArray, object>> exprArray, Expression<Func<TItem, object>> exprItem, int arrayIndex)
        {
            var bdyArray = exprArray.Body;
            var bdyItem = exprItem.Body;
            // For example, a TArray of Roster, an array member Shifts, index 2 and an item member
            // Start give "Roster.Shifts_2.Start".
            return string.Format("{0}.{1}_{2}.{3}",typeof(TArray).Name, GetMemberName(bdyArray), arrayIndex, GetMemberName(bdyItem));
        }

        public static string GetMemberName<T>(Expression<Func<T, object>> expression)
        {
            return GetMemberName(expression.Body);
        }

        public static string GetMemberName(Expression expression)
        {
            if (expression is MemberExpression)
            {
                var memberExpression = (MemberExpression)expression;
                // For x.Rule.Name this recurses into x.Rule and joins the parts with a dot. The
                // recursion stops at the lambda parameter, so the parameter's name never appears.
                if (memberExpression.Expression.NodeType == ExpressionType.MemberAccess)
                {
                    return GetMemberName(memberExpression.Expression) + "." + Convert.ToString(memberExpression.Member.Name);
                }

                return memberExpression.Member.Name;
            }

            if (expression is UnaryExpression)
            {
                var unaryExpression = (UnaryExpression)expression;
                // Only a boxing Convert is unwrapped. Any other unary node, such as a negation,
                // throws.
                if (unaryExpression.NodeType != ExpressionType.Convert)
                {
                    throw new Exception(string.Format("Cannot interpret member from {0}", expression));
                }

                return GetMemberName(unaryExpression.Operand);
            }

            throw new Exception(string.Format("Could not determine member from {0}", expression));
        }

        // note that the gui doesnt need to frig with convert type
        // getmembername will throw an exception otherwise
        public static Expression<Func<TDetail, object>> CreateExpression<TDetail,TElement>(Expression<Func<TDetail, object>> expr, string memName)
        {
            // memName must be a public property of TElement. The Convert is dropped, so the new
            // lambda's body is a member access that GetMemberName can read, boxed with a Convert
            // only when the property is a value type.
            PropertyInfo propertyInfo = typeof(TElement).GetProperty(memName);

            var bdy = expr.Body;            
            var trim = expr;
            if (bdy is UnaryExpression)
            {
                var unaryExpression = (UnaryExpression)expr.Body;
                if (unaryExpression.NodeType != ExpressionType.Convert)
                {
                    throw new Exception(string.Format("Cannot interpret member from {0}", bdy));
                }

                // The property is read from the unwrapped operand because the Convert has type
                // object, which lacks the property.
                return Expression.Lambda<Func<TDetail, object>>(BoxIfValueType(Expression.Property(unaryExpression.Operand, propertyInfo)), expr.Parameters);
            }

            return Expression.Lambda<Func<TDetail, object>>(BoxIfValueType(Expression.Property(trim.Body, propertyInfo)), expr.Parameters);
        }

        private static Expression BoxIfValueType(Expression body)
        {
            // A value-type body must be boxed to fit Func<TDetail, object>; a reference-type body
            // is returned unchanged.
            return body.Type.IsValueType ? Expression.Convert(body, typeof(object)) : body;
        }
    }
}
