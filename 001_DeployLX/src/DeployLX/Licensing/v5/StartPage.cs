using App.Collections;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The wizard's start page: blank, until a limit's page is shown over it.
	/// </summary>
	internal sealed class StartPage : Control3
	{
		public StartPage() : base(null)
		{
		}

		protected internal override void InitializePanel()
		{
		}
	}
}
