/*
 * A dialog asks for a new row count to recreate detail ranges. The OK command's can-execute
 * predicate also validates, setting IsValid and ValidationText as side effects. Because the
 * TextResize setter re-queries the command, validation reruns on every edit and the button stays
 * disabled while the text is invalid. Running OK records an OK result and closes the window. The
 * label and tooltip texts start with default wording that callers may replace.
 */
using System;
using C1.WPF.DataGrid;
using Prilelia.Excelerator.UI.Helpers;
using Prilelia.Wpf;
using Prilelia.Wpf.Async;
using Prilelia.Wpf.Enums;
using System.Windows;
using System.Windows.Controls;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf.Models;
using Prilelia.Excelerator.Types;
using Microsoft.VisualBasic.CompilerServices;
using Window = System.Windows.Window;

namespace Prilelia.Excelerator.UI.ViewModels
{
    public class ResizeRangesViewModel : ValidationViewModel
    {
        public ResizeRangesViewModel()
        {
            OKCommand = new RelayCommand(_ =>
            {
                Result = MessageBoxWindowResult.OK;
                // Result is set before closing, so code that reads it after the window closes sees
                // OK.
                CloseWindow();
            }
            , _ =>
            {
                // Empty or whitespace-only text fails with its own message before any numeric
                // conversion is tried.
                IsValid = !string.IsNullOrWhiteSpace(TextResize);
                if (!IsValid)
                {
                    ValidationText = "Enter sheet name";
                }
                else if (IsValid)
                {
                    try
                    {
                        // A decimal such as "12.6" fails; non-numeric or overflowing text throws
                        // and is caught below. Valid range is 1 to 999999, so "0" or "1000000"
                        // gives false.
                        IsValid = Conversions.ToDouble(TextResize) == Conversions.ToInteger(TextResize);
                        // The non-short-circuit | evaluates both bounds. For example, "250" passes
                        // and clears the message, while "-5" gives "Invalid Value".
                        IsValid = IsValid && !(Conversions.ToInteger(TextResize) < 1 | Conversions.ToInteger(TextResize) > 999999);
                        ValidationText = IsValid ? string.Empty : "Invalid Value";

                    }
                    catch (Exception)
                    {
                        IsValid = false;
                        ValidationText = "Invalid Value";

                    }

                }
                // This value is what CanExecute reports, so it enables or disables the OK button.
                return IsValid;
            }
            );

            Caption = "Recreate/Resize Detail Ranges";
            FormMaxWidth = 700;
        }

        public string TextResize
        {
            get
            {
                return _textResize;
            }
            set
            {
                SetPropertyValue(value, ref _textResize);
                // Forces the predicate above to run again, updating IsValid, ValidationText and
                // the button state as the user types.
                OKCommand.RaiseCanExecuteChanged();
            }
        }

        public bool IgnoreAllFormatting
        {
            get
            {
                return _ignoreAllFormatting;
            }
            set
            {
                SetPropertyValue(value, ref _ignoreAllFormatting);
            }
        }

        public string SheetNameTooltipText
        {
            get { return _sheetNameTooltipText; }
            set { SetPropertyValue(value, ref _sheetNameTooltipText); }
        }
        public string LabelContent
        {
            get { return _labelContent; }
            set { SetPropertyValue(value, ref _labelContent); }
        }
        public string LabelPrompt
        {
            get { return _LabelPrompt; }
            set { SetPropertyValue(value, ref _LabelPrompt); }
        }

        private string _textResize;
        private bool _ignoreAllFormatting;
        private string _sheetNameTooltipText = "Enter the new range size";
        private string _labelContent = "Enter the new range size";
        private string _LabelPrompt = "This option will delete and recreate all detail ranges, using the enter number of rows as the new number of rows.  Ranges will be recreated with current settings (colour, headings etc)";
    }
}
