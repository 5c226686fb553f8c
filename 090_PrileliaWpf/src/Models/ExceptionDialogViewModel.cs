using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Windows.Input;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Wpf.Models
{
    /// <summary>
    /// One name/description row of the details tree; InnerException holds the child rows.
    /// </summary>
    public class ExceptionLine : IExceptionLine
    {
        public ExceptionLine(string name, string description)
        {
            Name = name;
            Description = description;
        }

        public string Name { get; }
        public string Description { get; }
        public IList<IExceptionLine> InnerException { get; } = new List<IExceptionLine>();
    }

    /// <summary>
    /// Model of the exception dialog: heading, message, a detail toggle that also sets the
    /// dialog's height, and a tree of the exception's properties with matching clipboard text.
    /// </summary>
    public class ExceptionDialogViewModel : PrileliaButtonFormViewModel
    {
        private const double DialogHeight = 210;
        private const double DetailHeight = 320;

        private readonly List<string> _exceptionInformationList = new List<string>();
        private bool _showDetail;
        private bool _showCopied;
        private bool _exceptionControlIsVisible;
        private double _userControlHeight = double.NaN;
        private double _userControlWidth = double.NaN;

        public ExceptionDialogViewModel(Exception ex, string extraMessage)
        {
            Caption = "Exception";
            Buttons = MessageBoxWindowButtons.OK;
            ErrorHeading = extraMessage;
            ErrorDescription = ex.Message;
            ShowDetail = false;
            UserControlWidth = 600;
            ExceptionList = new List<IExceptionLine>();
            BuildTreeLayer(ex, ExceptionList);
        }

        public string ErrorHeading { get; set; }
        public string ErrorDescription { get; set; }
        public IList<IExceptionLine> ExceptionList { get; }

        public string ShowDetailContent => _showDetail ? "Hide Detail" : "Show Detail";

        /// <summary>
        /// The dialog is 210 high without the details and 320 more with them.
        /// </summary>
        public bool ShowDetail
        {
            get => _showDetail;
            set
            {
                _showDetail = value;
                UserControlHeight = value ? DialogHeight + DetailHeight : DialogHeight;
                ExceptionControlIsVisible = value;
                OnPropertyChanged(nameof(ShowDetail));
                OnPropertyChanged(nameof(ShowDetailContent));
            }
        }

        public bool ExceptionControlIsVisible
        {
            get => _exceptionControlIsVisible;
            set => SetPropertyValue(value, ref _exceptionControlIsVisible);
        }

        public double UserControlHeight
        {
            get => _userControlHeight;
            set => SetPropertyValue(value, ref _userControlHeight);
        }

        public double UserControlWidth
        {
            get => _userControlWidth;
            set => SetPropertyValue(value, ref _userControlWidth);
        }

        public bool ShowCopied
        {
            get => _showCopied;
            set => SetPropertyValue(value, ref _showCopied);
        }

        public ICommand ShowDetailCommand => new RelayCommand(_ => ShowDetail = !ShowDetail);

        public ICommand CopyToClipboardCommand => new RelayCommand(_ =>
        {
            System.Windows.Clipboard.SetText(ClipboardText);
            ShowCopied = true;
        });

        /// <summary>
        /// The heading followed by one entry per exception level, the innermost first.
        /// </summary>
        public string ClipboardText
        {
            get
            {
                var text = new StringBuilder(ErrorHeading + "\n\r\n\r");
                _exceptionInformationList.ForEach(item => text.Append(item));
                return text.ToString();
            }
        }

        /// <summary>
        /// Adds one row per public property that is not null. InnerException becomes a row whose
        /// children are built recursively, and Data one row listing its entries; neither goes into
        /// the clipboard entry, which holds the type name and the other rows.
        /// </summary>
        private void BuildTreeLayer(Exception e, IList<IExceptionLine> parent)
        {
            var information = new StringBuilder("\n\r\n\r" + e.GetType() + "\n\r\n\r");
            foreach (var property in e.GetType().GetProperties())
            {
                var value = property.GetValue(e);
                if (value == null)
                {
                    continue;
                }
                ExceptionLine line;
                if (property.Name == "InnerException")
                {
                    line = new ExceptionLine(property.Name, "Exception");
                    BuildTreeLayer(e.InnerException, line.InnerException);
                }
                else if (property.Name == "Data")
                {
                    var data = new StringBuilder();
                    foreach (DictionaryEntry entry in e.Data)
                    {
                        data.AppendLine(string.Format("Key: {0,-20}      Value: {1}", "'" + entry.Key + "'", entry.Value));
                    }
                    line = new ExceptionLine(property.Name, data.ToString());
                }
                else
                {
                    line = new ExceptionLine(property.Name, value.ToString());
                    information.Append(line.Name + "\n\r\n\r" + line.Description + "\n\r\n\r");
                }
                parent.Add(line);
            }
            _exceptionInformationList.Add(information.ToString());
        }
    }
}
