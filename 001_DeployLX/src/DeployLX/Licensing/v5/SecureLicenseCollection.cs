using System.Collections.ObjectModel;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// Licences, in the order they are tried.
	/// </summary>
	internal sealed class SecureLicenseCollection : Collection<SecureLicense>
	{
	}
}
