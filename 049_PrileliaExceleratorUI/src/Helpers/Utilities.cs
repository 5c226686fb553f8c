/*
 * Static helpers: one shows help through a settable provider or a notice when none is set, and one
 * starts a process and returns its exit code as a task.
 */
using System.Diagnostics;
using System.Threading;
using System.Threading.Tasks;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Wpf;

namespace Prilelia.Excelerator.UI.Helpers
{
    public class Utilities
    {
        public static IHelpProvider HelpProvider { get; set; }

        public static void ShowHelp(Control control, string fileName, string navigationKey)
        {
            // HelpProvider is static and must be assigned before help can open; until then each
            // call shows only this notice.
            if (HelpProvider == null)
            {
                CustomMessage.ShowMessage("Help is not available.", "Help", MessageBoxIcon.Asterisk, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1);
                return;
            }
            HelpProvider.ShowHelp(control, fileName, navigationKey);
        }

        /// <summary>
        /// The task completes with the process exit code when the process exits on its own; on
        /// cancellation the task is cancelled and the process killed.
        /// </summary>
        public static Task<int> RunProcessAsync(string fileName, CancellationToken cancelToken)
        {
            // Exit and cancellation each try to settle this task; whichever is first wins and the
            // other Try call does nothing.
            var tcs = new TaskCompletionSource<int>();

            var process = new Process();
            var tokenRegistration = cancelToken.Register(() =>
            {
                tcs.TrySetCanceled();
                process.Kill();
            });

            process.StartInfo.FileName = fileName;
            // Without this, Exited never fires and the task would never complete.
            process.EnableRaisingEvents = true;
            process.StartInfo.CreateNoWindow = false;
            process.Exited += (sender, e) =>
            {
                //Cancel deregisters cancellation token. 
                tokenRegistration.Dispose();
                tcs.TrySetResult(process.ExitCode);
                process.Dispose();
            };

            // If the file cannot be started, Start throws here to the caller rather than faulting
            // the returned task.
            process.Start();

            return tcs.Task;
        }
    }
}
