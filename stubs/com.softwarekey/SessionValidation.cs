// Stand-in for com.softwarekey's remote-session and virtual-machine checks (library not served).
// They look at what this machine shows: the session's environment, and the CPU and firmware
// vendor strings under Linux /proc and /sys.
using System;
using System.Linq;

namespace com.softwarekey.Client.Licensing
{
    public partial class RemoteSessionValidation
    {
        public bool IsRemoteSession { get; private set; }

        /// <summary>A Remote Desktop session names itself RDP-...; a remote shell sets SSH_CONNECTION.</summary>
        public void Validate()
        {
            var session = Environment.GetEnvironmentVariable("SESSIONNAME") ?? "";
            IsRemoteSession = session.StartsWith("RDP-", StringComparison.OrdinalIgnoreCase)
                              || !string.IsNullOrEmpty(Environment.GetEnvironmentVariable("SSH_CONNECTION"));
        }
    }

    public partial class VirtualMachineValidation
    {
        private static readonly string[] VirtualVendors =
            { "VMware", "VirtualBox", "innotek", "QEMU", "KVM", "Xen", "Bochs", "Parallels", "Virtual Machine", "Amazon EC2", "Google Compute Engine" };

        public bool IsVirtual { get; private set; }

        /// <summary>A hypervisor shows in the CPU flags or in the firmware's vendor and product names.</summary>
        public void Validate()
        {
            var flags = SystemIdentifierAlgorithm.CpuInfo("flags") ?? "";
            var firmware = string.Join(" ", new[] { "sys_vendor", "product_name", "bios_vendor" }.Select(SystemIdentifierAlgorithm.Dmi));
            IsVirtual = flags.Split(' ').Contains("hypervisor")
                        || VirtualVendors.Any(v => firmware.IndexOf(v, StringComparison.OrdinalIgnoreCase) >= 0);
        }
    }
}
