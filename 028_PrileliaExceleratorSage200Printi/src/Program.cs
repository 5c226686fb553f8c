using System;
using System.Windows.Forms;

namespace Prilelia.Excelerator.Sage200.Printing
{
    internal static class Program
    {
        /// <summary>
        /// Started by the add-in's printing service (or by hand) with the print port as the only
        /// argument.
        /// </summary>
        [STAThread]
        private static void Main(string[] args)
        {
            Application.Run(new PrintServerForm(args));
        }
    }
}
