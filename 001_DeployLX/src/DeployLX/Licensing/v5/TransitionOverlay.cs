using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The wizard's transition overlay: it lies over the client area showing a picture of it, and
	/// fades from one picture to the next. A fade that is not kept hides the overlay at its end and
	/// tells the completed handlers.
	/// </summary>
	internal sealed class TransitionOverlay : Control
	{
		private readonly Timer timer = new Timer { Interval = 15 };
		private Bitmap from;
		private Bitmap to;
		private int duration;
		private bool keep;
		private DateTime started;
		private float progress;
		private EventHandler completed;

		public TransitionOverlay()
		{
			SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint, true);
			this.timer.Tick += new EventHandler(OnTick);
		}

		public void AddCompletedHandler(EventHandler handler) { this.completed += handler; }

		/// <summary>
		/// True while a fade runs.
		/// </summary>
		public bool IsFading() { return this.timer.Enabled; }

		/// <summary>
		/// Shows from at once; with to, fades into it over milliseconds, then hides.
		/// </summary>
		public void ShowTransition(Bitmap from, Bitmap to, int milliseconds) { ShowTransition(from, to, milliseconds, false); }

		/// <summary>
		/// As ShowTransition without keep; with keep the overlay stays, showing to, when the fade ends.
		/// </summary>
		public void ShowTransition(Bitmap from, Bitmap to, int milliseconds, bool keep)
		{
			Release(this.from, from, to);
			Release(this.to, from, to);
			this.from = from;
			this.to = to;
			this.duration = Math.Max(milliseconds, 1);
			this.keep = keep;
			this.started = DateTime.Now;
			this.progress = 0f;
			Visible = true;
			BringToFront();
			if (to == null) this.timer.Stop();
			else this.timer.Start();
			Invalidate();
			Update();
		}

		private static void Release(Bitmap old, Bitmap from, Bitmap to)
		{
			if (old != null && old != from && old != to) old.Dispose();
		}

		private void OnTick(object sender, EventArgs e)
		{
			this.progress = Math.Min(1f, (float)(DateTime.Now - this.started).TotalMilliseconds / this.duration);
			Invalidate();
			if (this.progress < 1f) return;
			this.timer.Stop();
			if (!this.keep) Visible = false;
			if (this.completed != null) this.completed(this, EventArgs.Empty);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			if (this.from != null) e.Graphics.DrawImageUnscaled(this.from, 0, 0);
			if (this.to == null) return;
			using (ImageAttributes fade = new ImageAttributes())
			{
				fade.SetColorMatrix(new ColorMatrix { Matrix33 = this.progress });
				e.Graphics.DrawImage(this.to, new Rectangle(0, 0, this.to.Width, this.to.Height), 0, 0, this.to.Width, this.to.Height, GraphicsUnit.Pixel, fade);
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing) this.timer.Dispose();
			base.Dispose(disposing);
		}
	}
}
