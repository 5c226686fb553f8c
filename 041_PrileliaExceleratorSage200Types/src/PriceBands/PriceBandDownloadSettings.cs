/*
 * Browse settings extended with two data-contract-serialized flags for ignoring use-standard and
 * zero-value price band entries.
 */
using Prilelia.DTO.Base.Models;
using System.Runtime.Serialization;

namespace Prilelia.Excelerator.Sage200.Types.PriceBands
{
    public class PriceBandDownloadSettings: BrowseSettings
    {
        [DataMember]
        public bool IgnoreUseStandard { get; set; }
        [DataMember]
        public bool IgnoreZeroValue { get; set; }
    }
}
