using DeployLX.Licensing.v5;

namespace App.Collections
{
	/// <summary>
	/// The wizard page base under the name the wizard and its pages use: SuperFormPanel, whose
	/// PendingCallback is delegate20_0.
	/// </summary>
	internal abstract class Control3 : SuperFormPanel
	{
		protected Control3(Limit limit) : base(limit)
		{
		}

		internal ActivationCallback delegate20_0
		{
			get { return PendingCallback; }
			set { PendingCallback = value; }
		}
	}
}
