/*
 * Adapts WinForms message box calls to the Prilelia dialogs. The arguments are translated into a
 * MessageBoxViewModel, a PrileliaDialog is shown modally, and its MessageBoxWindowResult is
 * translated back into a DialogResult. ShowMessage and ShowInformation both end in
 * ShowMessageWithHelp; ShowException opens an ExceptionDialog instead.
 */
using System;
using System.Windows.Forms;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.Models;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Wpf
{
    /// <summary>
    /// Message boxes in the Prilelia dialog style, called with the WinForms message box
    /// arguments and answering with a WinForms DialogResult.
    /// </summary>
    public static class CustomMessage
    {
        public static IWpfControlServer WpfControlServer { get; set; } = new WpfControlServer();

        public static DialogResult ShowMessage(string message, string title = "", MessageBoxIcon msgIcon = MessageBoxIcon.None,
            MessageBoxButtons msgButtons = MessageBoxButtons.OK, MessageBoxDefaultButton msgDefault = MessageBoxDefaultButton.Button1)
        {
            // A null help page is passed on to the view model's HelpPage.
            return ShowMessageWithHelp(message, null, title, msgIcon, msgButtons, msgDefault);
        }

        public static DialogResult ShowMessageWithHelp(string message, string helpPage, string title = "", MessageBoxIcon msgIcon = MessageBoxIcon.None,
            MessageBoxButtons msgButtons = MessageBoxButtons.OK, MessageBoxDefaultButton msgDefault = MessageBoxDefaultButton.Button1)
        {
            // A null title becomes an empty string; the message is passed on as given.
            var viewModel = new MessageBoxViewModel(title ?? string.Empty, message)
            {
                HeaderIcon = ToWindowIcon(msgIcon),
                Buttons = ToWindowButtons(msgButtons),
                HelpPage = helpPage
            };
            return ToDialogResult(new PrileliaDialog(viewModel).ShowDialog());
        }

        public static DialogResult ShowInformation(string message)
        {
            return ShowMessage(message, "Information", MessageBoxIcon.Information);
        }

        public static void ShowException(Exception ex)
        {
            // The heading text is fixed, and the dialog's result is discarded.
            new ExceptionDialog(new ExceptionDialogViewModel(ex, "An unexpected error has occurred")).ShowDialog();
        }

        private static MessageBoxWindowIcons? ToWindowIcon(MessageBoxIcon icon)
        {
            switch (icon)
            {
                // In WinForms, Hand and Stop share Error's value, so they also give Stop; likewise
                // Exclamation gives Warning and Asterisk gives Information. None and any other
                // value give no icon.
                case MessageBoxIcon.Error: return MessageBoxWindowIcons.Stop;
                case MessageBoxIcon.Question: return MessageBoxWindowIcons.Question;
                case MessageBoxIcon.Warning: return MessageBoxWindowIcons.Warning;
                case MessageBoxIcon.Information: return MessageBoxWindowIcons.Information;
                default: return null;
            }
        }

        /// <summary>
        /// Retry answers as OK and Abort or Ignore as Cancel, the nearest buttons the dialog has.
        /// </summary>
        private static MessageBoxWindowButtons ToWindowButtons(MessageBoxButtons buttons)
        {
            switch (buttons)
            {
                case MessageBoxButtons.OK: return MessageBoxWindowButtons.OK;
                case MessageBoxButtons.YesNo: return MessageBoxWindowButtons.YesNo;
                // Yes, No and Cancel are built by combining two button flags with a bitwise OR.
                case MessageBoxButtons.YesNoCancel: return MessageBoxWindowButtons.YesNo | MessageBoxWindowButtons.Cancel;
                // OKCancel, AbortRetryIgnore and RetryCancel all reach this case.
                default: return MessageBoxWindowButtons.OKCancel;
            }
        }

        private static DialogResult ToDialogResult(MessageBoxWindowResult result)
        {
            switch (result)
            {
                case MessageBoxWindowResult.OK: return DialogResult.OK;
                case MessageBoxWindowResult.Yes: return DialogResult.Yes;
                case MessageBoxWindowResult.No: return DialogResult.No;
                case MessageBoxWindowResult.Cancel: return DialogResult.Cancel;
                // Any other result value gives None, the WinForms value for no answer.
                default: return DialogResult.None;
            }
        }
    }
}
