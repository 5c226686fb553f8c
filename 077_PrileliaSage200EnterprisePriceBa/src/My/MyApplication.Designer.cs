namespace Prilelia.Sage200Enterprise.PriceBands.My {
    using Microsoft.VisualBasic.ApplicationServices;
    using System.ComponentModel;
    using System.Runtime.CompilerServices;
    using System.CodeDom.Compiler;
    
    
    [GeneratedCodeAttribute("MyTemplate", "11.0.0.0")]
    [EditorBrowsableAttribute(EditorBrowsableState.Never)]
    internal class MyApplication : ApplicationBase {
    }
}
