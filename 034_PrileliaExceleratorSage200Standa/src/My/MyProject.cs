using System.CodeDom.Compiler;
using System.ComponentModel;

namespace Prilelia.Excelerator.Sage200.Standard.My
{
    /// <summary>
    /// The My objects of the part (My.Computer), as Visual Basic generates them.
    /// </summary>
    [GeneratedCode("MyTemplate", "11.0.0.0")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    internal static class MyProject
    {
        private static MyComputer _computer;

        internal static MyComputer Computer => _computer ?? (_computer = new MyComputer());
    }
}
