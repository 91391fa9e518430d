using System;
using System.Globalization;
using System.Reflection;
using System.Resources;

namespace Lookup
{
	/// <summary>
	/// A table of message texts: the resources named baseName in whichever loaded assembly embeds
	/// them, this library's own by default.
	/// </summary>
	internal sealed class ResourceLookup
	{
		private readonly ResourceManager manager;

		public ResourceLookup(string baseName)
		{
			Assembly owner = typeof(ResourceLookup).Assembly;
			foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
			{
				if (!assembly.IsDynamic && Array.IndexOf(assembly.GetManifestResourceNames(), baseName + ".resources") >= 0)
				{
					owner = assembly;
					break;
				}
			}
			this.manager = new ResourceManager(baseName, owner);
		}

		/// <summary>
		/// The text of key formatted with args; for a key the table lacks, the key itself when
		/// keyIfMissing is set, or else null.
		/// </summary>
		public string GetString(string key, bool keyIfMissing, object[] args)
		{
			string text = null;
			try
			{
				text = this.manager.GetString(key);
			}
			catch (MissingManifestResourceException)
			{
			}
			if (text == null) return keyIfMissing ? key : null;
			return args == null || args.Length == 0 ? text : string.Format(CultureInfo.CurrentCulture, text, args);
		}
	}
}
