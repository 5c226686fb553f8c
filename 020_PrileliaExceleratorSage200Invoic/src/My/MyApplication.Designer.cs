namespace Prilelia.Excelerator.Sage200.Invoicing.My
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "11.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
    internal class MyApplication
        : Microsoft.VisualBasic.ApplicationServices.ApplicationBase
    {
    }
}
