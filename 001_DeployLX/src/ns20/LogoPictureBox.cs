using System.Windows.Forms;

namespace ns20
{
	/// <summary>
	/// The vendor's logo in the wizard's footer.
	/// </summary>
	internal sealed class LogoPictureBox : PictureBox
	{
	}
}
