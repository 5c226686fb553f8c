/*
 * Browse settings that also persist the two price band download ignore flags as DataMember-marked
 * serializable properties.
 */
using Prilelia.DTO.Base.Models;
using Prilelia.DTO.Model;
using System.Runtime.Serialization;

namespace Prilelia.Excelerator.Sage200.PriceBands
{
    public class PriceBandDownloadSettings : BrowseSettings
    {
        [DataMember]
        public bool IgnoreUseStandard { get; set; }

        [DataMember]
        public bool IgnoreZeroValue { get; set; }
    }
}
