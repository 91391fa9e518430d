using System;
using System.Collections.Generic;
using System.IO;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// Values limits keep from run to run: a plain text file per limit key in the user's
	/// application-data folder, a "name=value" line per value.
	/// </summary>
	internal static class PersistentStore
	{
		/// <summary>
		/// The folder of the files, in the user's application-data folder.
		/// </summary>
		internal static readonly string Folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "DeployLX");

		public static string Read(string key, string name)
		{
			string value;
			return Load(key).TryGetValue(name, out value) ? value : null;
		}

		public static void Write(string key, string name, string value)
		{
			Dictionary<string, string> values = Load(key);
			values[name] = value;
			List<string> lines = new List<string>();
			foreach (KeyValuePair<string, string> pair in values) lines.Add(pair.Key + "=" + pair.Value);
			Directory.CreateDirectory(Folder);
			File.WriteAllLines(PathOf(key), lines.ToArray());
		}

		private static Dictionary<string, string> Load(string key)
		{
			Dictionary<string, string> values = new Dictionary<string, string>();
			string path = PathOf(key);
			if (!File.Exists(path)) return values;
			foreach (string line in File.ReadAllLines(path))
			{
				int split = line.IndexOf('=');
				if (split > 0) values[line.Substring(0, split)] = line.Substring(split + 1);
			}
			return values;
		}

		private static string PathOf(string key)
		{
			foreach (char c in Path.GetInvalidFileNameChars()) key = key.Replace(c, '_');
			return Path.Combine(Folder, key + ".txt");
		}
	}
}
