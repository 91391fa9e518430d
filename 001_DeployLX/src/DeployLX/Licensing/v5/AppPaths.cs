using System.IO;

namespace DeployLX.Licensing.v5
{
	internal static class AppPaths
	{
		/// <summary>
		/// The folder licence files are imported into, in the library's store; it is made when
		/// missing.
		/// </summary>
		public static string GetLicenseFolder()
		{
			return Directory.CreateDirectory(Path.Combine(PersistentStore.Folder, "Licenses")).FullName;
		}
	}
}
