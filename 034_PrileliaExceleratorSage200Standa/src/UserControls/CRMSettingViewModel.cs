/*
 * View model for the CRM settings dialog. URL and UserName go through mandatory-string validation
 * with their own messages, while Password is a plain property because the form copies it from the
 * password field.
 */
using Prilelia.Excelerator.UI.ViewModels;

namespace Prilelia.Excelerator.Sage200.Standard.UserControls
{
    public class CRMSettingViewModel : ValidationWithAsyncViewModel
    {
        private string _url;
        public string URL
        {
            get
            {
                return _url;
            }

            set
            {
                SetAndValidateMandatoryString(value, ref _url, "You must enter a URL", "URL");
            }
        }

        private string _userName;
        public string UserName
        {
            get
            {
                return _userName;
            }

            set
            {
                SetAndValidateMandatoryString(value, ref _userName, "You must enter a username", "UserName");
            }
        }
        public string Password { get; set; }
        /// <summary>
        /// New view models default to using the connector.
        /// </summary>
        public bool UseConnector { get; set; } = true;
    }
}
