using System.Drawing;
using System.Windows.Forms;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The glass panel of a page: the theme's skin image stretched over it, or frosted white when
	/// the theme has none.
	/// </summary>
	internal class SkinnedPanel : Panel
	{
		public SkinnedPanel()
		{
			DoubleBuffered = true;
			BackgroundImageLayout = ImageLayout.Stretch;
		}

		public void SetSkin(Image skin)
		{
			BackgroundImage = skin;
		}

		protected override void OnPaintBackground(PaintEventArgs e)
		{
			base.OnPaintBackground(e);
			if (BackgroundImage != null) return;
			using (SolidBrush glass = new SolidBrush(Color.FromArgb(210, Color.White)))
			{
				e.Graphics.FillRectangle(glass, ClientRectangle);
			}
		}
	}
}
