using System;
using LicenseAttributes;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// An online activation running on its own thread, as the activation page follows it.
	/// </summary>
	internal sealed class OnlineActivationJob : ExtensionOperation
	{
		public OnlineActivationJob(ValidationDelegate activation, LicenseContext context, bool reportErrors, object[] args, EventHandler completed) : base(activation, context, reportErrors, args, completed)
		{
		}

		public bool IsStopped { get { return method_0(); } }

		public ValidationResult Status { get { return method_3(); } }

		public void Stop() { method_2(); }
	}
}
