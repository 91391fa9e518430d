using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// Creates a limit by the name it writes: each concrete limit of this library is listed once
	/// under its LimitName.
	/// </summary>
	internal static class LimitFactory
	{
		private static readonly Dictionary<string, Type> types = FindLimitTypes();

		private static Dictionary<string, Type> FindLimitTypes()
		{
			Dictionary<string, Type> found = new Dictionary<string, Type>();
			foreach (Type type in typeof(Limit).Assembly.GetTypes())
			{
				if (!type.IsSubclassOf(typeof(Limit)) || type.IsAbstract) continue;
				// A bare instance, its constructor not run, is enough to ask the name.
				found[((Limit)FormatterServices.GetUninitializedObject(type)).LimitName] = type;
			}
			return found;
		}

		/// <summary>
		/// A new limit of the type written as name, or null when no limit is.
		/// </summary>
		public static Limit Create(string name)
		{
			Type type;
			return name != null && types.TryGetValue(name, out type) ? (Limit)Activator.CreateInstance(type, true) : null;
		}
	}
}
