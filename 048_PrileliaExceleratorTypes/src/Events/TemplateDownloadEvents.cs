using System;
using Prilelia.Excelerator.Types.Plugin;

namespace Prilelia.Excelerator.Types.Events
{
    /// <summary>
    /// Occurs before fetch from the app server
    /// </summary>
    public class BeforeFetchEvent : IClientEvent
    {
        public readonly DownloadArgument DownloadArgument;

        public BeforeFetchEvent(DownloadArgument downloadArgument)
        {
            // Both fetch events refuse a null download argument, so handlers can use it without
            // checking.
            DownloadArgument = downloadArgument ?? throw new ArgumentNullException("downloadArgument");
        }
    }

    /// <summary>
    /// Occurs after fetch from the app server
    /// </summary>
    public class AfterFetchEvent : IClientEvent
    {
        public readonly DownloadArgument DownloadArgument;

        public AfterFetchEvent(DownloadArgument downloadArgument)
        {
            DownloadArgument = downloadArgument ?? throw new ArgumentNullException("downloadArgument");
        }
    }
}
