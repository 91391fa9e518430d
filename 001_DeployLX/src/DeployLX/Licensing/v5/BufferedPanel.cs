using System.Windows.Forms;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A panel painted through a buffer, redrawn whole when resized.
	/// </summary>
	internal class BufferedPanel : Panel
	{
		public BufferedPanel()
		{
			SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint | ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor, true);
		}
	}
}
