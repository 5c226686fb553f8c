using System.IO;

namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// Where the add-in keeps its files: the module definition files are installed beside the
    /// add-in's assemblies (where they were installed, not the shadow copy they may run from).
    /// </summary>
    public class KeyPaths : IKeyPaths
    {
        /// <summary>
        /// The add-in's own logger, set by the add-in before the paths are read.
        /// </summary>
        public Prilelia.Logging.ILog Logger { get; set; }

        public string ConfigFilesDirectory()
        {
            var directory = Path.GetDirectoryName(new System.Uri(typeof(KeyPaths).Assembly.CodeBase).LocalPath);
            Logger?.Debug("Module definitions folder: " + directory);
            return directory;
        }
    }
}
