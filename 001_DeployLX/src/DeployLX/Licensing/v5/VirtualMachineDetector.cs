using System;
using System.IO;
using Microsoft.Win32;

namespace DeployLX.Licensing.v5
{
	internal static class VirtualMachineDetector
	{
		private static readonly string[] virtualVendors = { "vmware", "virtualbox", "kvm", "qemu", "xen", "virtual machine", "parallels", "bochs", "amazon ec2", "google compute engine" };

		/// <summary>
		/// Finds the machine kind, as a VirtualMachineLevel: from the DMI vendor and product names and
		/// the processor's hypervisor flag on Linux, from the BIOS names in the registry on Windows. A
		/// vendor name of a hypervisor, or the flag, means Virtual; no names to read means Unknown and
		/// a failure to read them Error.
		/// </summary>
		public static int smethod_0()
		{
			try
			{
				string names;
				bool hypervisor = false;
				if (Environment.OSVersion.Platform == PlatformID.Unix)
				{
					if (!File.Exists("/sys/class/dmi/id/sys_vendor") && !File.Exists("/proc/cpuinfo")) return (int)VirtualMachineLevel.Unknown;
					names = ReadText("/sys/class/dmi/id/sys_vendor") + " " + ReadText("/sys/class/dmi/id/product_name");
					hypervisor = ReadText("/proc/cpuinfo").Contains(" hypervisor");
				}
				else
				{
					using (RegistryKey key = Registry.LocalMachine.OpenSubKey(@"HARDWARE\DESCRIPTION\System\BIOS"))
					{
						if (key == null) return (int)VirtualMachineLevel.Unknown;
						names = key.GetValue("SystemManufacturer") + " " + key.GetValue("SystemProductName");
					}
				}

				names = names.ToLowerInvariant();
				foreach (string vendor in virtualVendors)
				{
					if (names.Contains(vendor)) return (int)VirtualMachineLevel.Virtual;
				}
				return (int)(hypervisor ? VirtualMachineLevel.Virtual : VirtualMachineLevel.Physical);
			}
			catch (Exception)
			{
				return (int)VirtualMachineLevel.Error;
			}
		}

		private static string ReadText(string path)
		{
			return File.Exists(path) ? File.ReadAllText(path) : string.Empty;
		}
	}
}
