using App.Collections;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The wizard's start page: blank, until a limit's page is shown over it.
	/// </summary>
	internal sealed class Control4 : Control3
	{
		public Control4() : base(null)
		{
		}

		protected internal override void InitializePanel()
		{
		}
	}
}
