using System.Drawing;
using System.Windows.Forms;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The glass panel of a page: the theme's skin image stretched over it, or frosted white when
	/// the theme has none and the panel is set to be glass (method_1).
	/// </summary>
	internal class SkinnedPanel : Panel
	{
		private bool glass;

		public SkinnedPanel()
		{
			DoubleBuffered = true;
			BackgroundImageLayout = ImageLayout.Stretch;
		}

		public void SetSkin(Image skin)
		{
			BackgroundImage = skin;
		}

		/// <summary>
		/// Whether the panel shows as frosted glass where the theme has no skin; else it is
		/// see-through there.
		/// </summary>
		public void method_1(bool glass)
		{
			this.glass = glass;
			Invalidate();
		}

		protected override void OnPaintBackground(PaintEventArgs e)
		{
			base.OnPaintBackground(e);
			if (BackgroundImage != null || !this.glass) return;
			using (SolidBrush glass = new SolidBrush(Color.FromArgb(210, Color.White)))
			{
				e.Graphics.FillRectangle(glass, ClientRectangle);
			}
		}
	}
}
