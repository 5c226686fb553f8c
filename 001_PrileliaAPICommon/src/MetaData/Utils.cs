/*
 * Walks member-access lambdas such as c => c.Address.City to produce dotted property paths. GetKey
 * only returns the path, while GetMemberName also puts the type name in front and, through
 * SetMemberName and SetMetaDataValues, fills a MetaDataField's Name, PropertyType and KeyRoot
 * along the way.
 */
using System;
using System.Linq;
using System.Linq.Expressions;
using Prilelia.API.Types;
using Prilelia.API.Types.MetaData;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.API.Common.MetaData
{
    public static class Utils
    {
        /// <summary>
        /// Returns the type name plus the path, e.g. Customer.Address.City; when a field is given,
        /// its KeyRoot gets the same type prefix and becomes Customer.Address, or just Customer for
        /// c =&gt; c.Id.
        /// </summary>
        public static string GetMemberName<T>(Expression<Func<T, object>> expression, MetaDataField metaDataField)
        {
            // The MemberExpression will only be able to evaulate an expression of the type "m => m.Id"
            var name = SetMemberName(expression.Body, metaDataField);

            var root = (typeof(T)).Name;
            if (metaDataField != null)
            {
                if (String.IsNullOrWhiteSpace(metaDataField.KeyRoot))
                {
                    metaDataField.KeyRoot = root;
                }
                else 
                {
                    metaDataField.KeyRoot =root + "." + metaDataField.KeyRoot;
                }
                
            }
            return root + "." + name;
        }
        /// <summary>
        /// Recurses from the last member toward the parameter, so the first SetMetaDataValues call
        /// sees the leaf and each later one a parent; the dotted path is rebuilt as the calls
        /// return.
        /// </summary>
        public static string SetMemberName(Expression expression, MetaDataField metadataField)
        {

            if (expression is MemberExpression)
            {

                var memberExpression = (MemberExpression)expression;

                // Recursion stops when the inner expression is not a member access, normally at
                // the lambda parameter.
                if (memberExpression.Expression.NodeType == ExpressionType.MemberAccess)
                {
                    SetMetaDataValues(memberExpression, metadataField);
                    return SetMemberName(memberExpression.Expression, metadataField) + '.' + memberExpression.Member.Name;
                }
                SetMetaDataValues(memberExpression, metadataField);
                return memberExpression.Member.Name;
            }

            if (expression is UnaryExpression)
            {

                var unaryExpression = (UnaryExpression)expression;
                // Only Convert is let through, which covers value-type members boxed to object,
                // e.g. c => c.Id; any other wrapper or expression shape throws.
                if (unaryExpression.NodeType != ExpressionType.Convert)
                {
                    throw new Exception(string.Format("Cannot interpret member from {0}", expression));
                }
                return SetMemberName(unaryExpression.Operand, metadataField);
            }

            throw new Exception(string.Format("Could not determine member from {0}", expression));
        }

        /// <summary>
        /// Same walk as SetMemberName but without touching any field or adding the type name: c
        /// =&gt; c.Address.City gives Address.City.
        /// </summary>
        public static string GetKey(Expression expression)
        {
            if (expression is MemberExpression)
            {
                var memberExpression = (MemberExpression)expression;

                if (memberExpression.Expression.NodeType == ExpressionType.MemberAccess)
                {
                    return GetKey(memberExpression.Expression) + '.' + memberExpression.Member.Name;
                }
                return memberExpression.Member.Name;
            }

            if (expression is UnaryExpression)
            {

                var unaryExpression = (UnaryExpression)expression;
                if (unaryExpression.NodeType != ExpressionType.Convert)
                {
                    throw new Exception(string.Format("Cannot interpret member from {0}", expression));
                }
                return GetKey(unaryExpression.Operand);
            }

            throw new Exception(string.Format("Could not determine member from {0}", expression));
        }

        /// <summary>
        /// The first call, on the leaf, sets Name and PropertyType; later calls prepend each parent
        /// to KeyRoot, so c =&gt; c.A.B.C ends with Name C and KeyRoot A.B.
        /// </summary>
        private static void SetMetaDataValues(MemberExpression expression, MetaDataField metaDataField)
        {
            if (metaDataField == null) return;
            
            if (String.IsNullOrWhiteSpace(metaDataField.Name)) 
            {
                metaDataField.Name = expression.Member.Name;
                // The member must be a property, since the cast to PropertyInfo fails for a field.
                var typeProperty = ((System.Reflection.PropertyInfo)(expression.Member)).PropertyType;
                // For generic types such as Nullable<int> or List<T> the data type comes from the
                // first type argument; an enum, nullable or not, maps as Enum.
                metaDataField.PropertyType = Prilelia.API.Types.Utils.PropertyToDataType(typeProperty);
            }
            else if (String.IsNullOrWhiteSpace(metaDataField.KeyRoot)) 
            {
                metaDataField.KeyRoot = expression.Member.Name;
            } 
            else 
            {
                metaDataField.KeyRoot = expression.Member.Name + "." + metaDataField.KeyRoot;
            }
        }
    }
}
