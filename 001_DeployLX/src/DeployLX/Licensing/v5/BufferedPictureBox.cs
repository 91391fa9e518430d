using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A picture box painted through a buffer, its image scaled smoothly or, turned off, by nearest
	/// pixel.
	/// </summary>
	internal class BufferedPictureBox : PictureBox
	{
		private bool smooth = true;

		public BufferedPictureBox()
		{
			DoubleBuffered = true;
		}

		public void SetSmooth(bool smooth)
		{
			this.smooth = smooth;
			Invalidate();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			e.Graphics.InterpolationMode = this.smooth ? InterpolationMode.HighQualityBicubic : InterpolationMode.NearestNeighbor;
			base.OnPaint(e);
		}
	}
}
