/*
 * Shows a splash limit's page. Once the session is loaded, it places the limit's splash image,
 * centred, over the panel; if the image cannot be got, it shows a shadowed label naming the
 * resource instead. When the host form sets the panel up, one Continue button becomes both its
 * accept and cancel button, and clicking it asks for the Next transition. A positive continue
 * delay disables that button and stops the form from closing. A one-second timer then counts down
 * on the button text, and at zero it enables the button and lets the form close again.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using App.Collections;
using Localization;
using LicenseAttributes;
using LimitEvents;

namespace DeployLX.Licensing.v5
{
	class SplashPanel : Control3
	{
		System.Windows.Forms.Timer myTimer = null;
		int myWaitTime;
		System.Windows.Forms.Button myButton;
		System.ComponentModel.IContainer components = null;
		
		public SplashPanel(DeployLX.Licensing.v5.SplashLimit splashLimit) : base(splashLimit)
		{
			this.InitializeComponent();
		}


		protected override void Dispose(bool disposing) {
			if (disposing && (components != null)) components.Dispose();
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.SuspendLayout();
			// 
			// SplashPanel
			// 
			this.Name = "SplashPanel";
			this.DockPadding.All = 0;
			this.ResumeLayout(false);

		}

		protected internal override void OnSessionLoaded(LicenseContext context)
		{
			base.OnSessionLoaded(context);
			SplashLimit limit = this.License as DeployLX.Licensing.v5.SplashLimit;
			// A null image picks the label branch below.
			Image image = DeployLX.Licensing.v5.Toolbox.GetExternalImage(limit.GetSplashResource(), context);
		
			if (image != null)
			{
				DeployLX.Licensing.v5.BufferedPictureBox pb = new DeployLX.Licensing.v5.BufferedPictureBox();
				// The box takes the panel's size as it is at this moment; it has no dock or
				// anchor, so it keeps that size afterwards.
				pb.SetBounds(0, 0, this.Width, this.Height);
				pb.Image = image;
				pb.BackColor = Color.Transparent;
				pb.SizeMode = PictureBoxSizeMode.CenterImage;
				this.Controls.Add(pb);
		
			}
			else
			{
				DeployLX.Licensing.v5.ShadowLabel shadow = new DeployLX.Licensing.v5.ShadowLabel();
				shadow.TextAlign = ContentAlignment.MiddleCenter;
				shadow.Text = Localizer.Format("E_CouldNotGetResource", limit.GetSplashResource());
				shadow.Dock = DockStyle.Fill;
				shadow.BackColor = Color.Transparent;
				this.Controls.Add(shadow);
			}

		}

		protected internal override void InitializePanel()
		{
			// Bind buttons
			this.myButton = this.CreateDefaultButton("#UI_Continue");
			this.myButton.Click += new EventHandler(this.myButton_Click);
			// Enter and Escape both press Continue.
			this.HostForm.AcceptButton = this.myButton;
			this.HostForm.CancelButton = this.myButton;

			SplashLimit limit = this.License as DeployLX.Licensing.v5.SplashLimit; 

			if (limit.GetContinueDelay() > 0)
			{
				// The timer is made once and reused if InitializePanel runs again, so the Tick
				// handler is attached only once.
				if (this.myTimer == null)
				{
					this.myTimer = new System.Windows.Forms.Timer();
					this.myTimer.Tick += new EventHandler(this.myTimer_Tick);
				}

				this.myTimer.Interval = 1000;
				this.myWaitTime = limit.GetContinueDelay();
				this.myTimer.Start();
				this.myButton.Enabled = false;
				// With AutoClose false, the host form cancels any close until the countdown ends.
				this.AutoClose = false;
			}
		}

		private void myButton_Click(object sender, EventArgs e)
		{
			this.RequestTransition(ActivationChoice.Next);
		}

		private void myTimer_Tick(object sender, EventArgs e)
		{
			// With a delay of 3, the first tick shows "(2)", the second "(1)", and the third stops
			// the timer and re-enables the button.
			this.myWaitTime--;

			if (this.myWaitTime > 0)
			{
				this.myButton.Text = String.Format("{0} ({1})", Localizer.Format("UI_Continue"), this.myWaitTime);
				return;
			}

			this.myTimer.Stop();
			this.myButton.Enabled = true;
			this.myButton.Text = Localizer.Format("UI_Continue");
			this.AutoClose = true;
		}
	}
}
