// Stand-in for WCFExtrasPlus.Wsdl.Documentation.XmlCommentsAttribute (WCFExtrasPlus is not served).
// It marks a service contract whose XML documentation comments belong in its published WSDL; this
// program hosts no WSDL, so the mark is all that is kept.
using System;

namespace WCFExtrasPlus.Wsdl.Documentation
{
    [AttributeUsage(AttributeTargets.Interface | AttributeTargets.Class, AllowMultiple = false)]
    public sealed class XmlCommentsAttribute : Attribute
    {
    }
}
