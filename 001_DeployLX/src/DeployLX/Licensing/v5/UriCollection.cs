using App.Collections;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The addresses of licence servers, in the order they are tried.
	/// </summary>
	internal sealed class UriCollection : StringCollection
	{
	}
}
