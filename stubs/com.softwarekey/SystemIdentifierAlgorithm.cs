// Stand-in for com.softwarekey's machine identifier algorithms (library not served). Each one
// reads what this machine shows of the named facts (Linux /proc and /sys, the runtime) and gives
// one identifier whose value is a hash of them; where nothing can be read it gives none.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace com.softwarekey.Client.Licensing
{
    public partial class SystemIdentifier
    {
        public SystemIdentifier(string name, string value)
        {
            Name = name;
            Value = value;
        }

        public string Name { get; }

        public string Value { get; }
    }

    public abstract partial class SystemIdentifierAlgorithm
    {
        public List<SystemIdentifier> GetIdentifiers()
        {
            var facts = ReadFacts().Where(f => !string.IsNullOrWhiteSpace(f)).Select(f => f.Trim()).ToList();
            var result = new List<SystemIdentifier>();
            if (facts.Count > 0)
            {
                using (var sha = SHA256.Create())
                {
                    var hash = sha.ComputeHash(Encoding.UTF8.GetBytes(string.Join("|", facts)));
                    result.Add(new SystemIdentifier(GetType().Name, BitConverter.ToString(hash).Replace("-", "")));
                }
            }
            return result;
        }

        protected abstract IEnumerable<string> ReadFacts();

        internal static string ReadFile(string path)
        {
            try
            {
                return File.Exists(path) ? File.ReadAllText(path) : null;
            }
            catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException)
            {
                return null;
            }
        }

        /// <summary>The first value of a "key : value" line of /proc/cpuinfo.</summary>
        internal static string CpuInfo(string key)
        {
            var text = ReadFile("/proc/cpuinfo") ?? "";
            return text.Split('\n')
                .Select(l => l.Split(new[] { ':' }, 2))
                .Where(p => p.Length == 2 && p[0].Trim() == key)
                .Select(p => p[1].Trim())
                .FirstOrDefault();
        }

        internal static string Dmi(string name) => ReadFile("/sys/class/dmi/id/" + name);

        internal static string MemTotal() =>
            (ReadFile("/proc/meminfo") ?? "").Split('\n').FirstOrDefault(l => l.StartsWith("MemTotal:"));
    }

    public partial class BiosUuidIdentifierAlgorithm : SystemIdentifierAlgorithm
    {
        protected override IEnumerable<string> ReadFacts() => new[] { Dmi("product_uuid") };
    }

    /// <summary>The UUID of the volume that /etc/fstab mounts at the root of the file system.</summary>
    public partial class HardDiskVolumeSerialIdentifierAlgorithm : SystemIdentifierAlgorithm
    {
        protected override IEnumerable<string> ReadFacts() =>
            (ReadFile("/etc/fstab") ?? "").Split('\n')
                .Select(l => l.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries))
                .Where(p => p.Length > 1 && p[1] == "/" && p[0].StartsWith("UUID="))
                .Select(p => p[0].Substring(5));
    }

    public partial class MotherboardManufacturerAndNameIdentifierAlgorithm : SystemIdentifierAlgorithm
    {
        protected override IEnumerable<string> ReadFacts() => new[] { Dmi("board_vendor"), Dmi("board_name") };
    }

    public partial class ProcessorNumberOfCoresIdentifierAlgorithm : SystemIdentifierAlgorithm
    {
        protected override IEnumerable<string> ReadFacts() => new[] { CpuInfo("cpu cores") };
    }

    public partial class ProcessorNumberOfLogicalProcessorsIdentifierAlgorithm : SystemIdentifierAlgorithm
    {
        protected override IEnumerable<string> ReadFacts() => new[] { Environment.ProcessorCount.ToString() };
    }

    public partial class ProcessorFamilyNameAndDeviceIdIdentifierAlgorithm : SystemIdentifierAlgorithm
    {
        protected override IEnumerable<string> ReadFacts() => new[] { CpuInfo("cpu family"), CpuInfo("model") };
    }

    public partial class ProcessorManufacturerAndSpeedIdentifierAlgorithm : SystemIdentifierAlgorithm
    {
        protected override IEnumerable<string> ReadFacts() => new[] { CpuInfo("vendor_id"), CpuInfo("model name") };
    }

    public partial class ProductNameAndStepIdentifierAlgorithm : SystemIdentifierAlgorithm
    {
        protected override IEnumerable<string> ReadFacts() => new[] { Environment.OSVersion.VersionString, CpuInfo("stepping") };
    }

    public partial class ProductTypeIdentifierAlgorithm : SystemIdentifierAlgorithm
    {
        protected override IEnumerable<string> ReadFacts() => new[] { Environment.OSVersion.Platform.ToString() };
    }

    public partial class RAMCountMaxAndCapationIdentifierAlgorithm : SystemIdentifierAlgorithm
    {
        protected override IEnumerable<string> ReadFacts() => new[] { MemTotal() };
    }

    /// <summary>The memory modules' captions and depth are not readable here: no identifier.</summary>
    public partial class RAMCaptionAndDepthIdentifierAlgorithm : SystemIdentifierAlgorithm
    {
        protected override IEnumerable<string> ReadFacts() => Enumerable.Empty<string>();
    }
}
