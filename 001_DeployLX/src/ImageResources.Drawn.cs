/*
 * Draws the wizard's images with GDI+ when each is first requested, and keeps each in a static
 * field of the other part, so later reads return the same object. Disc makes most of them from a
 * size, colour and sign; Padlock and Page draw the other two.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

/// <summary>
/// The wizard's images, drawn on first use into the fields of the other part: plain placeholder
/// art, a coloured disc with a sign, a padlock, a page.
/// </summary>
internal sealed partial class ImageResources
{
	internal static Image DefaultIcon { get { return defaultIcon ?? (defaultIcon = Padlock()); } }

	internal static Image InfoIcon { get { return infoIcon ?? (infoIcon = Disc(48, Color.SteelBlue, "i")); } }

	internal static Image WarningIcon { get { return warningIcon ?? (warningIcon = Disc(48, Color.DarkOrange, "!")); } }

	internal static Image ErrorIcon { get { return errorIcon ?? (errorIcon = Disc(48, Color.Firebrick, "×")); } }

	internal static Image HelpIcon { get { return helpIcon ?? (helpIcon = Disc(16, Color.SteelBlue, "?")); } }

	internal static Image PageIcon { get { return pageIcon ?? (pageIcon = Page()); } }

	internal static Image RequiredIcon { get { return requiredIcon ?? (requiredIcon = Disc(8, Color.Firebrick, "")); } }

	/// <summary>
	/// Disc always returns a Bitmap, so the cast holds; GetHicon makes the icon handle that
	/// Icon.FromHandle wraps.
	/// </summary>
	internal static Icon FormIcon { get { return formIcon ?? (formIcon = Icon.FromHandle(((Bitmap)Disc(32, Color.SteelBlue, "L")).GetHicon())); } }

	internal static Image BackIcon { get { return backIcon ?? (backIcon = Disc(16, Color.DimGray, "<")); } }

	internal static Image SmallInfoIcon { get { return smallInfoIcon ?? (smallInfoIcon = Disc(16, Color.SteelBlue, "i")); } }

	internal static Image BulletIcon { get { return bulletIcon ?? (bulletIcon = Disc(10, Color.SteelBlue, "")); } }

	internal static Image ActivateIcon { get { return activateIcon ?? (activateIcon = Disc(24, Color.SeaGreen, ">")); } }

	private static Image Disc(int size, Color color, string sign)
	{
		Bitmap bitmap = new Bitmap(size, size);
		using (Graphics graphics = Graphics.FromImage(bitmap))
		using (SolidBrush brush = new SolidBrush(color))
		using (Font font = new Font(FontFamily.GenericSansSerif, size * 0.5f, FontStyle.Bold, GraphicsUnit.Pixel))
		using (StringFormat centre = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center })
		{
			graphics.SmoothingMode = SmoothingMode.AntiAlias;
			// Width and height are size - 1, so the edge stays inside the bitmap: 0 to 47 on a
			// 48-pixel image.
			graphics.FillEllipse(brush, 0, 0, size - 1, size - 1);
			graphics.DrawString(sign, font, Brushes.White, new RectangleF(0, 0, size, size), centre);
		}
		return bitmap;
	}

	private static Image Padlock()
	{
		Bitmap bitmap = new Bitmap(48, 48);
		using (Graphics graphics = Graphics.FromImage(bitmap))
		using (Pen shackle = new Pen(Color.Silver, 5))
		{
			graphics.SmoothingMode = SmoothingMode.AntiAlias;
			// The arc's box spans x 13 to 35 and y 4 to 28; starting at 180 degrees and sweeping
			// 180 draws its upper half, which ends at y 16, where the two lines carry the shackle
			// down to 24.
			graphics.DrawArc(shackle, 13, 4, 22, 24, 180, 180);
			graphics.DrawLine(shackle, 13, 16, 13, 24);
			graphics.DrawLine(shackle, 35, 16, 35, 24);
			// The body covers y 22 to 46 and is filled after the shackle, so it hides the
			// shackle's lower ends.
			graphics.FillRectangle(Brushes.Goldenrod, 8, 22, 32, 24);
			graphics.FillEllipse(Brushes.SaddleBrown, 21, 29, 6, 6);
			graphics.FillRectangle(Brushes.SaddleBrown, 23, 33, 2, 7);
		}
		return bitmap;
	}

	private static Image Page()
	{
		Bitmap bitmap = new Bitmap(16, 16);
		using (Graphics graphics = Graphics.FromImage(bitmap))
		{
			graphics.FillRectangle(Brushes.White, 2, 0, 12, 15);
			graphics.DrawRectangle(Pens.Gray, 2, 0, 11, 15);
			// Draws the text lines at y 3, 6, 9 and 12.
			for (int y = 3; y < 14; y += 3) graphics.DrawLine(Pens.SteelBlue, 4, y, 11, y);
		}
		return bitmap;
	}
}
