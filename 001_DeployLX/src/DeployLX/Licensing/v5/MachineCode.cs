using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// This machine's code for an activation profile, which the user sends to the vendor: a SHA-256
	/// digest of what identifies the machine (its machine id where the system keeps one, else its
	/// name) and the profile, as 24 of SerialInfo's characters in four groups. It is the same at
	/// every call and every run on one machine.
	/// </summary>
	internal sealed class MachineCode
	{
		private readonly string text;

		internal MachineCode(string profile)
		{
			byte[] digest;
			using (SHA256 sha = SHA256.Create()) digest = sha.ComputeHash(Encoding.UTF8.GetBytes(MachineIdentity() + "|" + profile));
			StringBuilder code = new StringBuilder();
			for (int i = 0; i < 24; i++)
			{
				if (i > 0 && i % 6 == 0) code.Append('-');
				code.Append(SerialInfo.Characters[digest[i] % 32]);
			}
			this.text = code.ToString();
		}

		public string method_1() { return this.text; }

		private static string MachineIdentity()
		{
			foreach (string path in new string[] { "/etc/machine-id", "/var/lib/dbus/machine-id" })
			{
				if (File.Exists(path)) return File.ReadAllText(path).Trim();
			}
			return Environment.MachineName;
		}
	}
}
