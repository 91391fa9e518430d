using System.Drawing;
using System.Windows.Forms;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A button drawn over the theme's skin image, when there is one; without the frame it shows
	/// only its image (an icon button), and it can hide its focus rectangle.
	/// </summary>
	internal class SkinnedButton : Button
	{
		private Image skin;
		private bool framed = true;
		private bool focusCues = true;

		public void SetSkin(object skin)
		{
			this.skin = skin as Image;
			Invalidate();
		}

		public void SetShowFocusCues(bool showFocusCues) { this.focusCues = showFocusCues; }

		public void SetFramed(bool framed)
		{
			this.framed = framed;
			FlatAppearance.BorderSize = framed ? 1 : 0;
		}

		protected override bool ShowFocusCues
		{
			get { return this.focusCues && base.ShowFocusCues; }
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			if (this.skin == null || !this.framed)
			{
				base.OnPaint(e);
				return;
			}
			e.Graphics.DrawImage(this.skin, ClientRectangle);
			if (Image != null) e.Graphics.DrawImage(Image, (Width - Image.Width) / 2, (Height - Image.Height) / 2);
			TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, Enabled ? ForeColor : SystemColors.GrayText, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
		}
	}
}
