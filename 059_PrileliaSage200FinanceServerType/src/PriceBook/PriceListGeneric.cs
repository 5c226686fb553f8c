using System;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.PriceBook
{
    /// <summary>
    /// NotSet is 0, so a default value means no band layout was chosen.
    /// </summary>
    public enum PriceBandType
    {
        NotSet = 0,

        SideBySide,

        AsList,

        // The same layouts under the names that the price band code uses.
        SingleSideBySide = SideBySide,
        List = AsList
    }

    [DataContract]
    public enum PriceListSaveOption
    {
        [EnumMember]
        ReplaceAll,

        [EnumMember]
        Update
    }

    /// <summary>
    /// Flags values can be combined; ALL is 16, a bit apart from the others, not their union.
    /// </summary>
    [Flags]
    public enum PriceBandDownloadType
    {
        None = 0,
        IgnoreStandardPrice = 1,
        IgnoreZeroPrice = 2,
        ALL = 16,

    }
}
