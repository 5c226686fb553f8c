// Stand-in for Spring.NET (Spring.Core): Spring.Expressions, the expression language used for
// validation message parameters, validator conditions and cache keys. A small parser and
// evaluator: literals, #variables, property/field/method/indexer access, arithmetic, comparison,
// logical and conditional operators.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Text;

namespace Spring.Expressions
{
    /// <summary>A parsed expression that can be evaluated against a root object.</summary>
    public partial interface IExpression
    {
        object GetValue();
        object GetValue(object context);
        object GetValue(object context, IDictionary variables);
        void SetValue(object context, object newValue);
        void SetValue(object context, IDictionary variables, object newValue);
    }

    /// <summary>State of one evaluation: the root object and the variables.</summary>
    public partial class EvaluationContext
    {
        public EvaluationContext(object root, IDictionary variables)
        {
            RootContext = root;
            Variables = variables ?? new Hashtable();
        }

        public object RootContext { get; }
        public IDictionary Variables { get; }
    }

    /// <summary>A node of a parsed expression; children are the operands.</summary>
    public abstract partial class BaseNode : IExpression
    {
        private readonly List<BaseNode> _children = new List<BaseNode>();

        public virtual string Text { get; set; }

        protected IList<BaseNode> Children => _children;

        public void addChild(BaseNode node)
        {
            if (node != null) _children.Add(node);
        }

        protected internal abstract object Get(object context, EvaluationContext evalContext);

        protected internal virtual void Set(object context, EvaluationContext evalContext, object newValue)
        {
            throw new NotSupportedException("Expression '" + this + "' can't be assigned to.");
        }

        public object GetValue() => GetValue(null, null);
        public object GetValue(object context) => GetValue(context, null);

        public object GetValue(object context, IDictionary variables)
        {
            return Get(context, new EvaluationContext(context, variables));
        }

        public void SetValue(object context, object newValue) => SetValue(context, null, newValue);

        public void SetValue(object context, IDictionary variables, object newValue)
        {
            Set(context, new EvaluationContext(context, variables), newValue);
        }
    }

    /// <summary>The root of a parsed expression; it evaluates its first child.</summary>
    [Serializable]
    public partial class Expression : BaseNode
    {
        public Expression() { }

        public static IExpression Parse(string expression)
        {
            if (expression == null || expression.Trim().Length == 0)
            {
                return new Expression();
            }
            var root = new Expression { Text = expression };
            root.addChild(new ExpressionParser(expression).ParseAll());
            return root;
        }

        protected internal override object Get(object context, EvaluationContext evalContext)
        {
            return Children.Count == 0 ? context : Children[0].Get(context, evalContext);
        }

        protected internal override void Set(object context, EvaluationContext evalContext, object newValue)
        {
            if (Children.Count == 0) throw new NotSupportedException("An empty expression can't be assigned to.");
            Children[0].Set(context, evalContext, newValue);
        }

        public override string ToString() => Text ?? string.Empty;
    }

    /// <summary>A string literal; its value is its text as written.</summary>
    [Serializable]
    public partial class StringLiteralNode : BaseNode
    {
        protected internal override object Get(object context, EvaluationContext evalContext) => Text;
    }

    [Serializable]
    public partial class LiteralNode : BaseNode
    {
        public object Value { get; set; }
        protected internal override object Get(object context, EvaluationContext evalContext) => Value;
    }

    /// <summary>#name: a variable, or #this / #root.</summary>
    [Serializable]
    public partial class VariableNode : BaseNode
    {
        protected internal override object Get(object context, EvaluationContext evalContext)
        {
            if (Text == "this") return context;
            if (Text == "root") return evalContext.RootContext;
            return evalContext.Variables.Contains(Text) ? evalContext.Variables[Text] : null;
        }

        protected internal override void Set(object context, EvaluationContext evalContext, object newValue)
        {
            evalContext.Variables[Text] = newValue;
        }
    }

    /// <summary>A property, field or dictionary key of the object on its left (or of the context).</summary>
    [Serializable]
    public partial class PropertyOrFieldNode : BaseNode
    {
        internal BaseNode Target { get; set; }

        private object Owner(object context, EvaluationContext evalContext)
            => Target == null ? context : Target.Get(context, evalContext);

        protected internal override object Get(object context, EvaluationContext evalContext)
        {
            object owner = Owner(context, evalContext);
            if (owner == null)
            {
                if (Target == null && context == null) return null;
                throw new NullReferenceException("Can't read '" + Text + "' of a null value.");
            }
            if (owner is IDictionary dictionary && !HasMember(owner.GetType(), Text))
            {
                return dictionary.Contains(Text) ? dictionary[Text] : null;
            }
            Type type = owner as Type ?? owner.GetType();
            object instance = owner is Type ? null : owner;
            var flags = BindingFlags.Public | BindingFlags.IgnoreCase | (instance == null ? BindingFlags.Static : BindingFlags.Instance | BindingFlags.Static);
            PropertyInfo property = FindProperty(type, Text, flags);
            if (property != null) return property.GetValue(instance, null);
            FieldInfo field = type.GetField(Text, flags);
            if (field != null) return field.GetValue(instance);
            if (owner is Type t && t.IsEnum) return Enum.Parse(t, Text, true);
            throw new MissingMemberException(type.FullName, Text);
        }

        protected internal override void Set(object context, EvaluationContext evalContext, object newValue)
        {
            object owner = Owner(context, evalContext);
            if (owner is IDictionary dictionary && !HasMember(owner.GetType(), Text))
            {
                dictionary[Text] = newValue;
                return;
            }
            Type type = owner.GetType();
            var flags = BindingFlags.Public | BindingFlags.IgnoreCase | BindingFlags.Instance;
            PropertyInfo property = FindProperty(type, Text, flags);
            if (property != null)
            {
                property.SetValue(owner, TypeConversion.Convert(newValue, property.PropertyType), null);
                return;
            }
            FieldInfo field = type.GetField(Text, flags);
            if (field == null) throw new MissingMemberException(type.FullName, Text);
            field.SetValue(owner, TypeConversion.Convert(newValue, field.FieldType));
        }

        private static bool HasMember(Type type, string name)
            => FindProperty(type, name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase) != null;

        private static PropertyInfo FindProperty(Type type, string name, BindingFlags flags)
        {
            // The most derived declaration wins where a property is hidden (Shadows / new).
            for (Type t = type; t != null; t = t.BaseType)
            {
                foreach (PropertyInfo p in t.GetProperties(flags | BindingFlags.DeclaredOnly))
                {
                    if (string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase) && p.GetIndexParameters().Length == 0)
                    {
                        return p;
                    }
                }
            }
            if (type.IsInterface)
            {
                foreach (Type i in type.GetInterfaces())
                {
                    PropertyInfo p = FindProperty(i, name, flags);
                    if (p != null) return p;
                }
            }
            return null;
        }
    }

    /// <summary>A method call on the object on its left (or on the context).</summary>
    [Serializable]
    public partial class MethodNode : BaseNode
    {
        internal BaseNode Target { get; set; }

        protected internal override object Get(object context, EvaluationContext evalContext)
        {
            object owner = Target == null ? context : Target.Get(context, evalContext);
            var args = new object[Children.Count];
            for (int i = 0; i < args.Length; i++) args[i] = Children[i].Get(evalContext.RootContext, evalContext);
            if (owner == null) throw new NullReferenceException("Can't call '" + Text + "' on a null value.");
            Type type = owner as Type ?? owner.GetType();
            object instance = owner is Type ? null : owner;
            foreach (MethodInfo method in type.GetMethods(BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static))
            {
                if (!string.Equals(method.Name, Text, StringComparison.OrdinalIgnoreCase)) continue;
                ParameterInfo[] parameters = method.GetParameters();
                if (parameters.Length != args.Length || method.IsGenericMethodDefinition) continue;
                if (!method.IsStatic && instance == null) continue;
                var converted = new object[args.Length];
                bool ok = true;
                for (int i = 0; i < args.Length && ok; i++)
                {
                    ok = TypeConversion.TryConvert(args[i], parameters[i].ParameterType, out converted[i]);
                }
                if (ok) return method.Invoke(method.IsStatic ? null : instance, converted);
            }
            throw new MissingMethodException(type.FullName, Text);
        }
    }

    /// <summary>An indexer: list/array position or dictionary key.</summary>
    [Serializable]
    public partial class IndexerNode : BaseNode
    {
        internal BaseNode Target { get; set; }

        protected internal override object Get(object context, EvaluationContext evalContext)
        {
            object owner = Target == null ? context : Target.Get(context, evalContext);
            object index = Children[0].Get(evalContext.RootContext, evalContext);
            switch (owner)
            {
                case null: throw new NullReferenceException("Can't index a null value.");
                case string s: return s[System.Convert.ToInt32(index, CultureInfo.InvariantCulture)];
                case IDictionary d: return d.Contains(index) ? d[index] : null;
                case IList l: return l[System.Convert.ToInt32(index, CultureInfo.InvariantCulture)];
            }
            PropertyInfo item = owner.GetType().GetProperty("Item");
            if (item == null) throw new NotSupportedException(owner.GetType() + " has no indexer.");
            Type indexType = item.GetIndexParameters()[0].ParameterType;
            return item.GetValue(owner, new[] { TypeConversion.Convert(index, indexType) });
        }
    }

    /// <summary>Unary and binary operators and the conditional operator.</summary>
    [Serializable]
    public partial class OperatorNode : BaseNode
    {
        protected internal override object Get(object context, EvaluationContext evalContext)
        {
            switch (Text)
            {
                case "and": return ToBool(Children[0].Get(context, evalContext)) && ToBool(Children[1].Get(context, evalContext));
                case "or": return ToBool(Children[0].Get(context, evalContext)) || ToBool(Children[1].Get(context, evalContext));
                case "not": return !ToBool(Children[0].Get(context, evalContext));
                case "?": return ToBool(Children[0].Get(context, evalContext)) ? Children[1].Get(context, evalContext) : Children[2].Get(context, evalContext);
                case "neg":
                    object v = Children[0].Get(context, evalContext);
                    return v is double d ? -d : (object)(-System.Convert.ToDecimal(v, CultureInfo.InvariantCulture));
            }
            object left = Children[0].Get(context, evalContext);
            object right = Children[1].Get(context, evalContext);
            switch (Text)
            {
                case "+":
                    if (left is string || right is string || left is char || right is char)
                        return System.Convert.ToString(left, CultureInfo.InvariantCulture) + System.Convert.ToString(right, CultureInfo.InvariantCulture);
                    return Arithmetic(left, right);
                case "-":
                case "*":
                case "/":
                case "%":
                    return Arithmetic(left, right);
                case "==": return AreEqual(left, right);
                case "!=": return !AreEqual(left, right);
                case "<": return Compare(left, right) < 0;
                case "<=": return Compare(left, right) <= 0;
                case ">": return Compare(left, right) > 0;
                case ">=": return Compare(left, right) >= 0;
            }
            throw new NotSupportedException("Unknown operator " + Text);
        }

        internal static bool ToBool(object value)
        {
            if (value == null) return false;
            if (value is bool b) return b;
            return System.Convert.ToBoolean(value, CultureInfo.InvariantCulture);
        }

        private static bool IsNumber(object o)
            => o is byte || o is short || o is int || o is long || o is float || o is double || o is decimal
               || o is sbyte || o is ushort || o is uint || o is ulong;

        private object Arithmetic(object left, object right)
        {
            if (left is double || right is double || left is float || right is float)
            {
                double a = System.Convert.ToDouble(left, CultureInfo.InvariantCulture), b = System.Convert.ToDouble(right, CultureInfo.InvariantCulture);
                switch (Text) { case "+": return a + b; case "-": return a - b; case "*": return a * b; case "/": return a / b; default: return a % b; }
            }
            decimal x = System.Convert.ToDecimal(left, CultureInfo.InvariantCulture), y = System.Convert.ToDecimal(right, CultureInfo.InvariantCulture);
            decimal result;
            switch (Text) { case "+": result = x + y; break; case "-": result = x - y; break; case "*": result = x * y; break; case "/": result = x / y; break; default: result = x % y; break; }
            bool integral = (left is int || left is long || left is short || left is byte) && (right is int || right is long || right is short || right is byte);
            if (integral && Text != "/" && result >= int.MinValue && result <= int.MaxValue) return (int)result;
            return result;
        }

        internal static bool AreEqual(object left, object right)
        {
            if (left == null || right == null) return left == null && right == null;
            if (IsNumber(left) && IsNumber(right))
                return System.Convert.ToDecimal(left, CultureInfo.InvariantCulture) == System.Convert.ToDecimal(right, CultureInfo.InvariantCulture);
            if (left.GetType().IsEnum && right is string rs) return string.Equals(left.ToString(), rs, StringComparison.OrdinalIgnoreCase);
            if (right.GetType().IsEnum && left is string ls) return string.Equals(right.ToString(), ls, StringComparison.OrdinalIgnoreCase);
            if (left.GetType().IsEnum && IsNumber(right)) return System.Convert.ToInt64(left) == System.Convert.ToInt64(right);
            return left.Equals(right);
        }

        private static int Compare(object left, object right)
        {
            if (IsNumber(left) && IsNumber(right))
                return System.Convert.ToDecimal(left, CultureInfo.InvariantCulture).CompareTo(System.Convert.ToDecimal(right, CultureInfo.InvariantCulture));
            if (left is IComparable c) return c.CompareTo(TypeConversion.Convert(right, left.GetType()));
            throw new ArgumentException("Values of type " + left?.GetType() + " can't be compared.");
        }
    }

    /// <summary>{a, b, c}: a list of values.</summary>
    [Serializable]
    public partial class ListInitializerNode : BaseNode
    {
        protected internal override object Get(object context, EvaluationContext evalContext)
        {
            var list = new ArrayList();
            foreach (BaseNode child in Children) list.Add(child.Get(context, evalContext));
            return list;
        }
    }

    /// <summary>Recursive-descent parser for the expression text.</summary>
    internal sealed class ExpressionParser
    {
        private readonly string _text;
        private int _pos;

        public ExpressionParser(string text) { _text = text; }

        public BaseNode ParseAll()
        {
            BaseNode node = ParseConditional();
            SkipSpace();
            if (_pos < _text.Length) throw Error("Unexpected '" + _text.Substring(_pos) + "'");
            return node;
        }

        private FormatException Error(string message)
            => new FormatException("Invalid expression [" + _text + "]: " + message);

        private void SkipSpace()
        {
            while (_pos < _text.Length && char.IsWhiteSpace(_text[_pos])) _pos++;
        }

        private bool Accept(string token)
        {
            SkipSpace();
            if (string.CompareOrdinal(_text, _pos, token, 0, token.Length) != 0) return false;
            if (char.IsLetter(token[0]))
            {
                int end = _pos + token.Length;
                if (end < _text.Length && (char.IsLetterOrDigit(_text[end]) || _text[end] == '_')) return false;
            }
            _pos += token.Length;
            return true;
        }

        private void Expect(string token)
        {
            if (!Accept(token)) throw Error("'" + token + "' expected at " + _pos);
        }

        private static BaseNode Op(string op, params BaseNode[] operands)
        {
            var node = new OperatorNode { Text = op };
            foreach (BaseNode operand in operands) node.addChild(operand);
            return node;
        }

        private BaseNode ParseConditional()
        {
            BaseNode condition = ParseOr();
            if (Accept("?"))
            {
                BaseNode whenTrue = ParseConditional();
                Expect(":");
                BaseNode whenFalse = ParseConditional();
                return Op("?", condition, whenTrue, whenFalse);
            }
            return condition;
        }

        private BaseNode ParseOr()
        {
            BaseNode left = ParseAnd();
            while (Accept("||") || Accept("or")) left = Op("or", left, ParseAnd());
            return left;
        }

        private BaseNode ParseAnd()
        {
            BaseNode left = ParseNot();
            while (Accept("&&") || Accept("and")) left = Op("and", left, ParseNot());
            return left;
        }

        private BaseNode ParseNot()
        {
            SkipSpace();
            if ((_pos + 1 >= _text.Length || _text[_pos + 1] != '=') && Accept("!")) return Op("not", ParseNot());
            if (Accept("not")) return Op("not", ParseNot());
            return ParseRelational();
        }

        private BaseNode ParseRelational()
        {
            BaseNode left = ParseAdditive();
            // Spring.NET's relational operators in, is, between, like and matches are not parsed
            // by this stub, so an expression that uses them fails here with a FormatException.
            foreach (string op in new[] { "==", "!=", "<>", "<=", ">=", "<", ">", "=" })
            {
                if (Accept(op))
                {
                    string name = op == "<>" ? "!=" : op == "=" ? "==" : op;
                    return Op(name, left, ParseAdditive());
                }
            }
            return left;
        }

        private BaseNode ParseAdditive()
        {
            BaseNode left = ParseMultiplicative();
            while (true)
            {
                if (Accept("+")) left = Op("+", left, ParseMultiplicative());
                else if (Accept("-")) left = Op("-", left, ParseMultiplicative());
                else return left;
            }
        }

        /// <summary>
        /// This stub does not parse Spring.NET's ^ power operator, so an expression such as 2 ^ 3
        /// fails here with a FormatException.
        /// </summary>
        private BaseNode ParseMultiplicative()
        {
            BaseNode left = ParseUnary();
            while (true)
            {
                if (Accept("*")) left = Op("*", left, ParseUnary());
                else if (Accept("/")) left = Op("/", left, ParseUnary());
                else if (Accept("%")) left = Op("%", left, ParseUnary());
                else return left;
            }
        }

        private BaseNode ParseUnary()
        {
            if (Accept("-")) return Op("neg", ParseUnary());
            if (Accept("+")) return ParseUnary();
            return ParsePostfix(ParsePrimary());
        }

        private BaseNode ParsePostfix(BaseNode target)
        {
            while (true)
            {
                if (Accept("."))
                {
                    target = ParseMember(target);
                }
                else if (Accept("["))
                {
                    var indexer = new IndexerNode { Target = target, Text = "[]" };
                    indexer.addChild(ParseConditional());
                    Expect("]");
                    target = indexer;
                }
                else
                {
                    return target;
                }
            }
        }

        private string ReadIdentifier()
        {
            SkipSpace();
            int start = _pos;
            while (_pos < _text.Length && (char.IsLetterOrDigit(_text[_pos]) || _text[_pos] == '_')) _pos++;
            if (start == _pos) throw Error("identifier expected at " + start);
            return _text.Substring(start, _pos - start);
        }

        private BaseNode ParseMember(BaseNode target)
        {
            string name = ReadIdentifier();
            if (Accept("("))
            {
                var method = new MethodNode { Target = target, Text = name };
                if (!Accept(")"))
                {
                    do { method.addChild(ParseConditional()); } while (Accept(","));
                    Expect(")");
                }
                return method;
            }
            return new PropertyOrFieldNode { Target = target, Text = name };
        }

        private BaseNode ParsePrimary()
        {
            SkipSpace();
            if (_pos >= _text.Length) throw Error("unexpected end");
            char c = _text[_pos];
            if (c == '(')
            {
                _pos++;
                BaseNode inner = ParseConditional();
                Expect(")");
                return inner;
            }
            if (c == '\'')
            {
                var sb = new StringBuilder();
                _pos++;
                while (true)
                {
                    if (_pos >= _text.Length) throw Error("unterminated string");
                    if (_text[_pos] == '\'')
                    {
                        if (_pos + 1 < _text.Length && _text[_pos + 1] == '\'') { sb.Append('\''); _pos += 2; continue; }
                        _pos++;
                        break;
                    }
                    sb.Append(_text[_pos++]);
                }
                return new StringLiteralNode { Text = sb.ToString() };
            }
            if (c == '#')
            {
                _pos++;
                return new VariableNode { Text = ReadIdentifier() };
            }
            if (c == '{')
            {
                _pos++;
                var list = new ListInitializerNode { Text = "{}" };
                if (!Accept("}"))
                {
                    do { list.addChild(ParseConditional()); } while (Accept(","));
                    Expect("}");
                }
                return list;
            }
            // Only digits and points are read. A literal with a point gives a decimal here, while
            // Spring.NET gives a double unless an m or f suffix is written. This stub also parses
            // no suffixes, exponents or hex literals such as 0xFF, which Spring.NET accepts.
            if (char.IsDigit(c))
            {
                int start = _pos;
                while (_pos < _text.Length && (char.IsDigit(_text[_pos]) || _text[_pos] == '.')) _pos++;
                string number = _text.Substring(start, _pos - start);
                object value = number.Contains(".")
                    ? (object)decimal.Parse(number, CultureInfo.InvariantCulture)
                    : long.Parse(number, CultureInfo.InvariantCulture) is long l && l <= int.MaxValue ? (object)(int)l : long.Parse(number, CultureInfo.InvariantCulture);
                return new LiteralNode { Text = number, Value = value };
            }
            if (Accept("null")) return new LiteralNode { Text = "null", Value = null };
            if (Accept("true")) return new LiteralNode { Text = "true", Value = true };
            if (Accept("false")) return new LiteralNode { Text = "false", Value = false };
            // Anything else is read as a member name or method call on the context. So Spring.NET
            // forms such as T(System.DateTime) type expressions, date('...') literals, new
            // constructor calls and @(name) object references are not recognised by this stub as
            // they are in Spring.NET.
            return ParseMember(null);
        }
    }

    /// <summary>Conversions of values to the types of properties and parameters.</summary>
    public static partial class TypeConversion
    {
        public static object Convert(object value, Type targetType)
        {
            if (TryConvert(value, targetType, out object result)) return result;
            throw new InvalidCastException("Can't convert [" + value + "] to " + targetType);
        }

        public static bool TryConvert(object value, Type targetType, out object result)
        {
            result = value;
            if (targetType == typeof(object) || targetType.IsByRef) return true;
            if (value == null)
            {
                result = null;
                return !targetType.IsValueType || Nullable.GetUnderlyingType(targetType) != null;
            }
            if (targetType.IsInstanceOfType(value)) return true;
            Type underlying = Nullable.GetUnderlyingType(targetType) ?? targetType;
            try
            {
                if (underlying.IsEnum)
                {
                    result = value is string s ? Enum.Parse(underlying, s.Replace('|', ','), true) : Enum.ToObject(underlying, value);
                    return true;
                }
                if (underlying == typeof(Type) && value is string typeName)
                {
                    result = Spring.Core.TypeResolution.TypeResolutionUtils.ResolveType(typeName);
                    return true;
                }
                if (underlying == typeof(TimeSpan) && value is string span)
                {
                    result = TimeSpan.Parse(span, CultureInfo.InvariantCulture);
                    return true;
                }
                if (underlying == typeof(Guid) && value is string guid)
                {
                    result = new Guid(guid);
                    return true;
                }
                if (underlying.IsArray && value is string csv)
                {
                    string[] parts = csv.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                    Array array = Array.CreateInstance(underlying.GetElementType(), parts.Length);
                    for (int i = 0; i < parts.Length; i++) array.SetValue(Convert(parts[i].Trim(), underlying.GetElementType()), i);
                    result = array;
                    return true;
                }
                if (value is IConvertible && typeof(IConvertible).IsAssignableFrom(underlying))
                {
                    result = System.Convert.ChangeType(value, underlying, CultureInfo.InvariantCulture);
                    return true;
                }
            }
            catch (Exception e) when (e is FormatException || e is InvalidCastException || e is OverflowException || e is ArgumentException || e is TypeLoadException)
            {
                return false;
            }
            System.ComponentModel.TypeConverter converter = System.ComponentModel.TypeDescriptor.GetConverter(underlying);
            if (converter.CanConvertFrom(value.GetType()))
            {
                try
                {
                    result = converter.ConvertFrom(null, CultureInfo.InvariantCulture, value);
                    return true;
                }
                catch (Exception) { return false; }
            }
            return false;
        }
    }
}
