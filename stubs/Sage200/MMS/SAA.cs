// Stand-in for the Sage 200 SDK (not the real SDK): Sage.MMS.SAA.Client - the features the
// logged-on user may use, from the user's feature list in the demo company's data.
using System.Collections.Generic;
using System.Linq;
using Sage.ObjectStore;

namespace Sage.MMS.SAA.Client
{
    public partial class FeatureTarget
    {
        public string Action { get; set; }
    }

    public static partial class SAADesktopAPI
    {
        /// <summary>The features the connected user may use.</summary>
        public static List<FeatureTarget> GetFeatureTargetsForUser() =>
            (Sage.Accounting.Application.ActiveUser?.Features ?? new List<string>()).Select(f => new FeatureTarget { Action = f }).ToList();
    }
}
