namespace Prilelia.Excelerator.Types.MetaData
{
    /// <summary>
    /// None is 3, not 0, so a default-initialized field reads as Header.
    /// </summary>
    public enum HeadDetailInd
    {
        Header = 0,
        Detail = 1,
        HeaderDetail = 2,
        None = 3
    }
}
