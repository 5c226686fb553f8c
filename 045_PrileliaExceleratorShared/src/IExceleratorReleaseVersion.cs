namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// The release of the installed add-in.
    /// </summary>
    public interface IExceleratorReleaseVersion
    {
        string VersionFileName { get; set; }

        ExceleratorBuildVersion GetExceleratorReleaseVersion();
    }
}
