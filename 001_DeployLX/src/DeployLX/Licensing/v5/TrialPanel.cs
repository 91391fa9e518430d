/*
 * Builds the trial page in two steps. OnSessionLoaded fills the body with the logo, the terms, and
 * a bold caption over a progress bar for each IExtendableLimit found under the trial limit.
 * InitializePanel adds the buttons and, for an active trial with a ContinueDelay, starts a
 * one-second countdown on Continue.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using LicenseAttributes;
using LimitEvents;
using Localization;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The trial's page: its terms, the days left of each period under it, and the choices: go on
	/// with the trial (after its delay, and not once it has expired), extend it, buy, or exit.
	/// </summary>
	internal sealed class TrialPanel : SplitPanel
	{
		private readonly TrialLimit limit;
		private Button continueButton;
		private Timer timer;
		private int waitTime;

		public TrialPanel(TrialLimit limit) : base(limit)
		{
			this.limit = limit;
		}

		protected internal override void OnSessionLoaded(LicenseContext context)
		{
			base.OnSessionLoaded(context);
			Image logo = Toolbox.GetExternalImage(this.limit.LogoResource, context);
			if (logo != null) Logo = logo;
			// AddText returns the next free top: the terms label is 120 high at top 16, so the
			// first period starts at 16 + 120 + 4 = 140.
			int top = AddText(this.limit.Terms ?? Localizer.smethod_0("UI_TrialTerms", context.Settings.Product), 16, ThemeFont.Medium);
			foreach (IExtendableLimit period in this.limit.method_9().method_12(typeof(IExtendableLimit), true))
			{
				int minimum, maximum, remaining;
				// The three out values give the bar its range and fill, so it shows what remains
				// of each period.
				period.imethod_17(context, out minimum, out maximum, out remaining);
				top = AddText(period.imethod_16(context), top, ThemeFont.Bold);
				ProgressBar bar = new ProgressBar { Minimum = minimum, Maximum = maximum, Value = remaining };
				bar.SetBounds(16, top, 466, 16);
				BodyPanel.Controls.Add(bar);
				// A caption takes 24 + 4 pixels and the bar 16 plus a 12-pixel gap, so each period
				// moves the layout 56 pixels down: from 140, the next one starts at 196.
				top += 28;
			}
		}

		private int AddText(string text, int top, ThemeFont font)
		{
			ThemeLabel label = new ThemeLabel { Text = text, BackColor = Color.Transparent };
			label.SetThemeFont(font);
			label.SetBounds(16, top, 466, font == ThemeFont.Medium ? 120 : 24);
			BodyPanel.Controls.Add(label);
			return label.Bottom + 4;
		}

		protected internal override void InitializePanel()
		{
			LicenseContext context = HostForm.LicenseSession;
			ShowMessage(Localizer.smethod_0("UI_TrialTitle", context.Settings.Product), null);
			Button exit = CreateDefaultButton("#UI_Exit");
			exit.Click += new EventHandler(OnExitClicked);
			HostForm.CancelButton = exit;
			if (this.limit.PurchaseUrl != null) CreateButton("#UI_BuyNow", -1).Click += new EventHandler(OnBuyClicked);
			if (!this.limit.HideExtendButton) CreateButton("#UI_Extend", -1).Click += new EventHandler(OnExtendClicked);
			this.continueButton = CreateButton("#UI_ContinueTrial", -1);
			this.continueButton.Click += new EventHandler(OnContinueClicked);
			// On an inactive trial, Continue stays disabled and there is no accept button or
			// countdown; Exit remains, along with Buy and Extend where shown.
			this.continueButton.Enabled = this.limit.IsTrialActive(context);
			if (!this.continueButton.Enabled) return;
			HostForm.AcceptButton = this.continueButton;
			if (this.limit.ContinueDelay <= 0) return;
			// As on the splash: the button counts down a second a tick, and the page cannot be
			// closed until it is enabled.
			if (this.timer == null)
			{
				// Made once and kept, so running InitializePanel again restarts the same timer
				// without adding a second Tick handler.
				this.timer = new Timer { Interval = 1000 };
				this.timer.Tick += new EventHandler(OnTick);
			}
			this.waitTime = this.limit.ContinueDelay;
			this.continueButton.Enabled = false;
			this.continueButton.Text = string.Format("{0} ({1})", Localizer.GetString("UI_ContinueTrial"), this.waitTime);
			AutoClose = false;
			this.timer.Start();
		}

		private void OnTick(object sender, EventArgs e)
		{
			// With a delay of 3, the button reads (3), then (2) and (1) on the first two ticks;
			// the third tick, about three seconds in, enables it.
			this.waitTime--;
			if (this.waitTime > 0)
			{
				this.continueButton.Text = string.Format("{0} ({1})", Localizer.GetString("UI_ContinueTrial"), this.waitTime);
				return;
			}
			this.timer.Stop();
			this.continueButton.Enabled = true;
			this.continueButton.Text = Localizer.GetString("UI_ContinueTrial");
			AutoClose = true;
		}

		private void OnContinueClicked(object sender, EventArgs e)
		{
			// Continue closes with const_1 and Exit with const_2; Exit is also the form's
			// CancelButton, so Escape does the same.
			RequestTransition(ActivationChoice.const_1);
		}

		private void OnExitClicked(object sender, EventArgs e)
		{
			RequestTransition(ActivationChoice.const_2);
		}

		private void OnBuyClicked(object sender, EventArgs e)
		{
			OpenProductPage();
		}

		private void OnExtendClicked(object sender, EventArgs e)
		{
			RunAction("EXTEND", null);
		}

		protected override void Dispose(bool disposing)
		{
			// The timer exists only once a delay has started it.
			if (disposing && this.timer != null) this.timer.Dispose();
			base.Dispose(disposing);
		}
	}
}
