namespace Prilelia.Excelerator.Types.MetaData
{
    /// <summary>
    /// None is 3, not 0, so a default-initialized field reads as Header. The metadata sources
    /// name the same roles in several ways: the aliases below share the value of the role they
    /// name (Account and Master are the record's own header fields; Ignore, Unknown and
    /// Unspecified take no part in header or detail). Error marks a role that could not be told.
    /// </summary>
    public enum HeadDetailInd
    {
        Header = 0,
        Detail = 1,
        HeaderDetail = 2,
        None = 3,
        Error = 4,
        Head = Header,
        HeaderOnly = Header,
        Account = Header,
        Master = Header,
        DetailOnly = Detail,
        Both = HeaderDetail,
        Ignore = None,
        Unknown = None,
        Unspecified = None
    }
}
