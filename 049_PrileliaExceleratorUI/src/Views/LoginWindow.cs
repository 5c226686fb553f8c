using System;
using System.Windows;
using System.Windows.Controls;

namespace Prilelia.Excelerator.LoginUI
{
    /// <summary>
    /// The Sage login window: it shows LoginContent (the login control) and raises IntroComplete
    /// once it is shown.
    /// </summary>
    public class LoginWindow : Window
    {
        private readonly ContentControl _content = new ContentControl();

        public LoginWindow()
        {
            Title = "Login";
            SizeToContent = SizeToContent.WidthAndHeight;
            WindowStartupLocation = WindowStartupLocation.CenterScreen;
            Content = _content;
            Loaded += (_, __) => IntroComplete?.Invoke(this);
        }

        public event Action<object> IntroComplete;

        public string HelpWebPage { get; set; }

        public object LoginContent
        {
            get => _content.Content;
            set => _content.Content = value;
        }

        /// <summary>
        /// A failed login leaves the window open in front, showing the view model's message.
        /// </summary>
        public void Fail()
        {
            Activate();
        }
    }
}
