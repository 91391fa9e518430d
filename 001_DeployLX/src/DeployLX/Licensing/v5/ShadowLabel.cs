using System.Drawing;
using System.Windows.Forms;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A ThemeLabel whose text casts a DropShadow.
	/// </summary>
	internal class ShadowLabel : ThemeLabel
	{
		private readonly DropShadow shadow = new DropShadow();

		public DropShadow GetShadow() { return this.shadow; }

		public DropShadow method_15() { return GetShadow(); }

		protected override void OnPaint(PaintEventArgs e)
		{
			using (StringFormat format = new StringFormat())
			{
				int align = (int)TextAlign;
				format.Alignment = (align & 0x444) != 0 ? StringAlignment.Far : (align & 0x222) != 0 ? StringAlignment.Center : StringAlignment.Near;
				format.LineAlignment = align >= 0x100 ? StringAlignment.Far : align >= 0x10 ? StringAlignment.Center : StringAlignment.Near;
				this.shadow.Draw(e.Graphics, Text, Font, new RectangleF(Padding.Left, Padding.Top, Width - Padding.Horizontal, Height - Padding.Vertical), format);
			}
			base.OnPaint(e);
		}
	}
}
