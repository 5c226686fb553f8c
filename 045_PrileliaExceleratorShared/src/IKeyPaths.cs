namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// Where the add-in keeps its files.
    /// </summary>
    public interface IKeyPaths
    {
        /// <summary>
        /// The folder of the module definition files.
        /// </summary>
        string ConfigFilesDirectory();
    }
}
