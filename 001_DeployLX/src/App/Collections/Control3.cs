using DeployLX.Licensing.v5;

namespace App.Collections
{
	/// <summary>
	/// The wizard page base under the name the wizard and its pages use: SuperFormPanel.
	/// </summary>
	internal abstract class Control3 : SuperFormPanel
	{
		protected Control3(Limit limit) : base(limit)
		{
		}
	}
}
