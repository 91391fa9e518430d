/*
 * Runs one online registration of the values given to the constructor and shows how it goes.
 * InitializePanel adds Back and Retry and then calls Start, which clears any earlier failure and
 * calls BeginRegister with OnCompleted as its callback. OnCompleted either passes the outcome on
 * to the page that opened this one or switches to the failure view. Retry calls Start again with
 * the same values, as often as the user asks.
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
	/// Registers the values with the limit's servers while the user waits. Success closes the page
	/// with const_1, a request to validate again with const_5, a refused serial with GoBack (the
	/// registration page tells of it); a refusal by the servers is shown here with its record, with
	/// Retry and Back.
	/// </summary>
	internal sealed class RegisterOnlinePanel : SplitPanel
	{
		private readonly Form1 limit;
		private readonly LicenseValuesDictionary values;
		private readonly ThemeLabel status = new ThemeLabel();
		private readonly ProgressBar progress = new ProgressBar { Style = ProgressBarStyle.Marquee };
		private readonly TextBox details = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false, Visible = false };
		private Button back;
		private Button retry;

		public RegisterOnlinePanel(Form1 limit, LicenseValuesDictionary values) : base(limit)
		{
			this.limit = limit;
			this.values = values;
			this.status.BackColor = Color.Transparent;
			this.status.SetThemeFont(ThemeFont.Medium);
			this.status.SetBounds(16, 16, 466, 56);
			this.progress.SetBounds(16, 80, 466, 16);
			// The details box takes the progress bar's place, and only one of them is visible at a
			// time: progress while a request runs, details after a failure.
			this.details.SetBounds(16, 80, 466, 300);
			BodyPanel.Controls.Add(this.status);
			BodyPanel.Controls.Add(this.progress);
			BodyPanel.Controls.Add(this.details);
		}

		protected internal override void InitializePanel()
		{
			ShowMessage("UI_RegisterOnlineTitle", null);
			this.back = CreateDefaultButton("#UI_Back");
			this.back.Click += new EventHandler(OnBackClicked);
			this.retry = CreateButton("#UI_Retry", -1);
			this.retry.Click += new EventHandler(OnRetryClicked);
			HostForm.CancelButton = this.back;
			Start();
		}

		private void Start()
		{
			this.status.Text = Localizer.GetString("UI_RegisteringOnline");
			this.progress.Visible = true;
			this.details.Visible = false;
			// Both buttons stay disabled until OnCompleted, so Back and Retry do nothing while a
			// request runs.
			this.back.Enabled = this.retry.Enabled = false;
			AutoClose = false;
			this.limit.BeginRegister(HostForm.LicenseSession, true, this.values, new EventHandler(OnCompleted));
		}

		private void OnCompleted(object sender, EventArgs e)
		{
			AutoClose = true;
			// Invalid and any result not listed here fall through to the failure view below.
			switch (((ExtensionOperation)sender).method_3())
			{
				case ValidationResult.Valid:
					RequestTransition(ActivationChoice.const_1);
					return;
				case ValidationResult.Retry:
					RequestTransition(ActivationChoice.const_5);
					return;
				case ValidationResult.Canceled:
					RequestTransition(ActivationChoice.GoBack);
					return;
			}
			// The session's latest record is shown as text, and a null record leaves the box
			// empty.
			ValidationRecord record = HostForm.LicenseSession.method_23();
			Icon = IconLibrary.GetErrorIcon();
			this.status.Text = Localizer.GetString("E_CouldNotRegister");
			this.progress.Visible = false;
			this.details.Text = record == null ? null : record.ToString();
			this.details.Visible = true;
			this.back.Enabled = this.retry.Enabled = true;
			// After a failure, Enter retries while Escape still goes back.
			HostForm.AcceptButton = this.retry;
		}

		private void OnRetryClicked(object sender, EventArgs e)
		{
			Start();
		}

		private void OnBackClicked(object sender, EventArgs e)
		{
			RequestTransition(ActivationChoice.GoBack);
		}
	}
}
