using DeployLX.Licensing.v5;

namespace LicenseAttributes
{
	/// <summary>
	/// The values of a registration in a session: those entered in it (method_21), and those a
	/// licence of the session's file holds from a registration before (method_22). Until values are
	/// entered, the registration page starts from the licence's (bool_0).
	/// </summary>
	internal sealed class RegistrationValues
	{
		private readonly LicenseValuesDictionary entered = new LicenseValuesDictionary();
		private readonly SecureLicense registered;

		internal RegistrationValues(SecureLicense registered)
		{
			this.registered = registered;
		}

		public LicenseValuesDictionary method_21() { return this.entered; }

		public LicenseValuesDictionary method_22() { return this.registered == null ? null : this.registered.GetValues(); }

		public bool bool_0 { get { return this.entered.Count == 0 && this.registered != null; } }
	}
}
