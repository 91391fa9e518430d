using System.Drawing;
using System.Windows.Forms;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The glass panel of a page: the theme's skin image stretched over it, or, when the theme has
	/// none, frosted white if the panel is set to be frosted (SetFrosted).
	/// </summary>
	internal class SkinnedPanel : Panel
	{
		private bool frosted;

		public SkinnedPanel()
		{
			DoubleBuffered = true;
			BackgroundImageLayout = ImageLayout.Stretch;
		}

		public void SetFrosted(bool frosted)
		{
			this.frosted = frosted;
			Invalidate();
		}

		public void SetSkin(Image skin)
		{
			BackgroundImage = skin;
		}

		protected override void OnPaintBackground(PaintEventArgs e)
		{
			base.OnPaintBackground(e);
			if (BackgroundImage != null || !this.frosted) return;
			using (SolidBrush glass = new SolidBrush(Color.FromArgb(210, Color.White)))
			{
				e.Graphics.FillRectangle(glass, ClientRectangle);
			}
		}
	}
}
