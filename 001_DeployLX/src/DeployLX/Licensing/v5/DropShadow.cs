using System.Drawing;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The shadow under a ShadowLabel's text: its colour at an opacity (0-255) a stroke, offset down
	/// and right by the distance and spread around by the blur, one stroke per pixel of spread.
	/// </summary>
	internal sealed class DropShadow
	{
		private bool enabled = true;
		private Color color = Color.Black;
		private int opacity = 64;
		private int blur;
		private int distance = 1;

		public void SetEnabled(bool value) { this.enabled = value; }

		public void SetColor(Color value) { this.color = value; }

		public void SetOpacity(int value) { this.opacity = value; }

		public void SetBlur(int value) { this.blur = value; }

		public void SetDistance(int value) { this.distance = value; }

		internal void Draw(Graphics graphics, string text, Font font, RectangleF bounds, StringFormat format)
		{
			if (!this.enabled || string.IsNullOrEmpty(text)) return;
			using (SolidBrush brush = new SolidBrush(Color.FromArgb(this.opacity, this.color)))
			{
				for (int x = -this.blur; x <= this.blur; x++)
				{
					for (int y = -this.blur; y <= this.blur; y++)
					{
						RectangleF stroke = bounds;
						stroke.Offset(this.distance + x, this.distance + y);
						graphics.DrawString(text, font, brush, stroke, format);
					}
				}
			}
		}
	}
}
