namespace Prilelia.Excelerator.Types.Interfaces
{
    /// <summary>
    /// The company picker that the company ranges of a sheet open.
    /// </summary>
    public interface IBrowseCompany : IBrowse
    {
    }
}
