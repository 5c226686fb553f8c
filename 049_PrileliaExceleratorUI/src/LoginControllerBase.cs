using System;
using System.Threading.Tasks;
using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using ISageApplication = Prilelia.Sage200.Server.Types.ISageApplication;

namespace Prilelia.Excelerator.UI
{
    /// <summary>
    /// What a Sage login controller works with: the Sage application it connects, the saved login
    /// details, and the news page shown once after a logon.
    /// </summary>
    public abstract class LoginControllerBase
    {
        protected readonly ISettingsService _newsSettingsService;
        protected readonly IApplicationConnectionSettingsService _userPwdSettingsService;
        protected readonly ISageApplication _sageApplication;

        protected LoginControllerBase(ISettingsService newsSettingsService, IApplicationConnectionSettingsService userPwdSettingsService, ISageApplication sageApplication)
        {
            _newsSettingsService = newsSettingsService;
            _userPwdSettingsService = userPwdSettingsService ?? throw new ArgumentNullException(nameof(userPwdSettingsService));
            _sageApplication = sageApplication ?? throw new ArgumentNullException(nameof(sageApplication));
        }

        /// <summary>
        /// Settings id under which the news page last shown is kept.
        /// </summary>
        protected virtual string NewsSettingsFileName => "NewsSettings";

        /// <summary>
        /// The news page; none is set here, so no news is shown.
        /// </summary>
        protected virtual string NewsWebPage => null;

        protected virtual string HelpWebPage => "https://help.prilelia.example";

        /// <summary>
        /// Opens the news page found by GetWebPageAndSettings, and records it as shown.
        /// </summary>
        protected void ShowWebPage(Task<string> webPageTask)
        {
            var webPage = webPageTask.Result;
            if (string.IsNullOrWhiteSpace(webPage))
            {
                return;
            }
            _newsSettingsService?.SaveSettings(NewsSettingsFileName, webPage, new TaskServiceArgs());
            System.Diagnostics.Process.Start(webPage);
        }

        protected static class NewsPageHelper
        {
            /// <summary>
            /// The news page to show: webPage, unless there is none or the saved settings say it
            /// was shown already.
            /// </summary>
            public static Task<string> GetWebPageAndSettings(string settingsFileName, string webPage, ISettingsService settingsService)
            {
                return Task.Run(() =>
                {
                    if (string.IsNullOrWhiteSpace(webPage) || settingsService == null)
                    {
                        return null;
                    }
                    var lastShown = settingsService.GetSettings<string>(settingsFileName, new TaskServiceArgs());
                    return lastShown == webPage ? null : webPage;
                });
            }
        }
    }
}
