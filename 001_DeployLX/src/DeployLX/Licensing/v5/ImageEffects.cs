using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The blur behind the wizard's dialogs: a box blur, across then down.
	/// </summary>
	internal static class ImageEffects
	{
		public static BlurFilter CreateBlurFilter(float radius) { return new BlurFilter((int)Math.Round(radius)); }

		/// <summary>
		/// A blurred copy of source.
		/// </summary>
		public static Bitmap Blur(Bitmap source, BlurFilter filter)
		{
			Bitmap result = source.Clone(new Rectangle(0, 0, source.Width, source.Height), PixelFormat.Format32bppArgb);
			BitmapData data = result.LockBits(new Rectangle(0, 0, result.Width, result.Height), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb);
			int[] pixels = new int[data.Stride / 4 * result.Height];
			Marshal.Copy(data.Scan0, pixels, 0, pixels.Length);
			int stride = data.Stride / 4;
			pixels = Pass(pixels, result.Width, result.Height, 1, stride, filter.Radius);
			pixels = Pass(pixels, result.Height, result.Width, stride, 1, filter.Radius);
			Marshal.Copy(pixels, 0, data.Scan0, pixels.Length);
			result.UnlockBits(data);
			return result;
		}

		/// <summary>
		/// Averages each pixel with its neighbours within radius along one direction: length pixels
		/// a line, step apart, lines count of them, next apart.
		/// </summary>
		private static int[] Pass(int[] pixels, int length, int count, int step, int next, int radius)
		{
			int[] output = (int[])pixels.Clone();
			for (int line = 0; line < count; line++)
			{
				for (int i = 0; i < length; i++)
				{
					int a = 0, r = 0, g = 0, b = 0, n = 0;
					for (int k = Math.Max(0, i - radius); k <= Math.Min(length - 1, i + radius); k++, n++)
					{
						int pixel = pixels[line * next + k * step];
						a += (pixel >> 24) & 255;
						r += (pixel >> 16) & 255;
						g += (pixel >> 8) & 255;
						b += pixel & 255;
					}
					output[line * next + i * step] = (a / n << 24) | (r / n << 16) | (g / n << 8) | (b / n);
				}
			}
			return output;
		}
	}

	internal sealed class BlurFilter
	{
		public readonly int Radius;

		public BlurFilter(int radius)
		{
			this.Radius = radius;
		}
	}
}
