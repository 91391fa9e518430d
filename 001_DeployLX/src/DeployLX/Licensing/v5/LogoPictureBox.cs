using System.Windows.Forms;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The vendor's logo in the wizard's footer.
	/// </summary>
	internal sealed class LogoPictureBox : PictureBox
	{
	}
}
