// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Common.Expressions.
namespace Sage.Common.Expressions
{
    public enum InOperator { In = 0, Or = 0, Equal = 0, EqualTo = 0, Equals = 0, Contains = 1 }
}
