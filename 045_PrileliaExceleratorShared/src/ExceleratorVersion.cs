/*
 * Supplies release version data by reading the file version of the executing assembly, and defines
 * the data-contract type that carries it.
 */
using System.Diagnostics;
using System.Reflection;
using System.Runtime.Serialization;

namespace Prilelia.Excelerator.Shared
{
    public class ExceleratorReleaseVersion : IExceleratorReleaseVersion
    {
        public string VersionFileName { get; set; }
        /// <summary>
        /// Only ReleaseID is filled, from the assembly's file version; VersionFileName is not read,
        /// and the other fields stay null.
        /// </summary>
        public ExceleratorBuildVersion GetExceleratorReleaseVersion()
        {
            var _Result = new ExceleratorBuildVersion() { };
            var _fileVersion = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location);
            _Result.ReleaseID = _fileVersion.FileVersion;
            return _Result;
        }
    }

    [DataContract]
    public class ExceleratorBuildVersion
    {
        [DataMember]
        public string ReleaseID { get; set; }

        [DataMember]
        public string ReleaseName { get; set; }

        [DataMember]
        public string Description { get; set; }

        [DataMember]
        public string BuildVersion { get; set; }

        [DataMember]
        public string ModulesInstalled { get; set; }
    }
}
