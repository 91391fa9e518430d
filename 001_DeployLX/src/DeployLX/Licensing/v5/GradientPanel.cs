using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A panel shaded from its BackColor to a fade colour: across the panel at an angle, or from a
	/// start point to an end point when an end is set; Reflected goes to the fade colour and back,
	/// Radial fades an ellipse out from the centre. It can show a brand image at a position.
	/// </summary>
	internal class GradientPanel : BufferedPanel
	{
		private Color fade = Color.Empty;
		private float angle;
		private GradientStyle style;
		private Point start;
		private Point end;
		private Image brand;
		private Point brandPosition;
		private bool showBrand;

		public void SetFadeColor(Color color)
		{
			this.fade = color;
			Invalidate();
		}

		public Color GetFadeColor() { return this.fade; }

		public void SetGradientAngle(float angle) { this.angle = angle; }

		public void SetGradientStyle(GradientStyle style) { this.style = style; }

		public void SetGradientStart(Point start) { this.start = start; }

		public void SetGradientEnd(Point end) { this.end = end; }

		public void SetBrand(Image brand)
		{
			this.brand = brand;
			Invalidate();
		}

		public Image GetBrand() { return this.brand; }

		public void SetBrandPosition(Point position) { this.brandPosition = position; }

		public void SetShowBrand(bool showBrand) { this.showBrand = showBrand; }

		protected override void OnPaintBackground(PaintEventArgs e)
		{
			base.OnPaintBackground(e);
			Rectangle client = ClientRectangle;
			if (this.fade != Color.Empty && client.Width > 0 && client.Height > 0)
			{
				if (this.style == GradientStyle.Radial)
				{
					Rectangle area = this.end.IsEmpty ? client : Rectangle.FromLTRB(System.Math.Min(this.start.X, this.end.X), System.Math.Min(this.start.Y, this.end.Y), System.Math.Max(this.start.X, this.end.X), System.Math.Max(this.start.Y, this.end.Y));
					using (GraphicsPath path = new GraphicsPath())
					{
						path.AddEllipse(area);
						using (PathGradientBrush brush = area.Width > 0 && area.Height > 0 ? new PathGradientBrush(path) { CenterColor = this.fade, SurroundColors = new[] { BackColor } } : null)
						{
							if (brush != null) e.Graphics.FillPath(brush, path);
						}
					}
				}
				else if (this.start != this.end || this.end.IsEmpty)
				{
					using (LinearGradientBrush brush = this.end.IsEmpty ? new LinearGradientBrush(client, BackColor, this.fade, this.angle) : new LinearGradientBrush(this.start, this.end, BackColor, this.fade))
					{
						if (this.style == GradientStyle.Reflected) brush.SetBlendTriangularShape(0.5f);
						e.Graphics.FillRectangle(brush, client);
					}
				}
			}
			if (this.showBrand && this.brand != null) e.Graphics.DrawImage(this.brand, this.brandPosition);
		}
	}
}
