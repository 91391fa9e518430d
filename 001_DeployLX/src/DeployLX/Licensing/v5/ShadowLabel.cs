using System.Drawing;
using System.Windows.Forms;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A ThemeLabel whose text casts a DropShadow, its own or one it shares (the wizard's), moved by
	/// the label's shadow offset.
	/// </summary>
	internal class ShadowLabel : ThemeLabel
	{
		private DropShadow shadow = new DropShadow();
		private Point shadowOffset;

		public DropShadow GetShadow() { return this.shadow; }

		public void SetShadow(DropShadow shadow) { this.shadow = shadow; }

		public void SetShadowOffset(Point offset) { this.shadowOffset = offset; }

		protected override void OnPaint(PaintEventArgs e)
		{
			using (StringFormat format = new StringFormat())
			{
				int align = (int)TextAlign;
				format.Alignment = (align & 0x444) != 0 ? StringAlignment.Far : (align & 0x222) != 0 ? StringAlignment.Center : StringAlignment.Near;
				format.LineAlignment = align >= 0x100 ? StringAlignment.Far : align >= 0x10 ? StringAlignment.Center : StringAlignment.Near;
				this.shadow.Draw(e.Graphics, Text, Font, new RectangleF(Padding.Left + this.shadowOffset.X, Padding.Top + this.shadowOffset.Y, Width - Padding.Horizontal, Height - Padding.Vertical), format);
			}
			base.OnPaint(e);
		}
	}
}
