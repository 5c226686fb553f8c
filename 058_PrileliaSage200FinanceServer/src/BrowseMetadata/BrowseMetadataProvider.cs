namespace Prilelia.Sage200.Finance.Server.BrowseMetadata
{
    using Prilelia.Sage200.Finance.Types.BrowseMetadata;

    /// <summary>
    /// The browse meta data provider.
    /// </summary>
    public class BrowseMetadataProvider : IBrowseMetadataProvider
    {
    }
}
