using App.Collections;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The custom fields of a registration limit, in the order the page shows them.
	/// </summary>
	internal sealed class CustomRegistrationFieldCollection : NotifyingCollection<CustomRegistrationField>
	{
	}
}
