/*
 * Runs the main activation screen. It offers online and manual activation, a remind-later button
 * with an optional countdown, extension of the limits tied to the "Unactivated" state, and a
 * nickname sent along with activation. InitializePanel builds the footer buttons and fills the
 * side status panel with a label and progress bar per extendable limit. OnSessionLoaded sets the
 * texts and nickname and hides the options the limit does not allow. Each action goes through
 * RunAction with a callback that maps its result to RequestTransition. The timer and
 * _secondsRemaining together keep remind-later disabled and AutoClose off until the count reaches
 * zero.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using LimitEvents;
using LicenseAttributes;
using Localization;

namespace DeployLX.Licensing.v5
{
	internal class ActivationPanel : SplitPanel
	{
		public ActivationPanel(ActivationLimit limit) : base(limit)
		{
			this.InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			// The timer is created lazily in InitializePanel only when a countdown is needed, so
			// it can still be null here.
			if (this._countdownTimer != null)
			{
				this._countdownTimer.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this._statusPanel = new BufferedPanel();  
			this._extend = new Button();  
			this._activateTitle = new ShadowLabel();  
			this._activateOnline = new SkinnedButton();  
			this._activateManually = new SkinnedButton();  
			this._notice = new ShadowLabel();  
			this._requiredSummary = new ShadowLabel();  
			this._newSerial = new ShadowLabel();  
			this._moreAboutActivationLink = new ShadowLabel();  
			this._registrationPanel = new SkinnedPanel();  
			this._nicknameLabel = new Label();  
			this._nicknameText = new TextBox();  
			this.SidePanel.SuspendLayout();
			this.BodyPanel.SuspendLayout();
			this._registrationPanel.SuspendLayout();
			this.SuspendLayout();
			this.SidePanel.Controls.Add(this._statusPanel);
			this.SidePanel.Controls.Add(this._extend);
			this.SidePanel.Location = new Point(0, 0);
			this.SidePanel.Size = new Size(170, 421);
			this.SidePanel.Controls.SetChildIndex(this._extend, 0);
			this.SidePanel.Controls.SetChildIndex(this._statusPanel, 0);
			this.BodyPanel.Controls.Add(this._registrationPanel);
			this.BodyPanel.Controls.Add(this._moreAboutActivationLink);
			this.BodyPanel.Controls.Add(this._newSerial);
			this.BodyPanel.Controls.Add(this._requiredSummary);
			this.BodyPanel.Controls.Add(this._notice);
			this.BodyPanel.Controls.Add(this._activateManually);
			this.BodyPanel.Controls.Add(this._activateOnline);
			this.BodyPanel.Controls.Add(this._activateTitle);
			this.BodyPanel.Location = new Point(170, 0);
			this.BodyPanel.Size = new Size(514, 421);
			this._statusPanel.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left);
			this._statusPanel.BackColor = Color.Transparent;
			this._statusPanel.BackgroundImageLayout = ImageLayout.None;
			this._statusPanel.Location = new Point(20, 141);
			this._statusPanel.Name = "_statusPanel";
			this._statusPanel.Size = new Size(130, 217);
			this._statusPanel.TabIndex = 4;
			this._extend.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
			this._extend.FlatStyle = FlatStyle.System;
			this._extend.Location = new Point(20, 364);
			this._extend.Name = "_extend";
			this._extend.Size = new Size(130, 23);
			this._extend.TabIndex = 0;
			this._extend.Text = "#UI_EnterExtensionCode";
			this._extend.UseVisualStyleBackColor = false;
			this._extend.Click += this._extend_Click;
			this._activateTitle.AutoEllipsis = true;
			this._activateTitle.Location = new Point(14, 16);
			this._activateTitle.Name = "_activateTitle";
			this._activateTitle.Size = new Size(482, 34);
			this._activateTitle.TabIndex = 0;
			this._activateTitle.Text = "UI_ActivateTitle";
			this._activateTitle.SetColorNames(new string[]
			{
				"PanelTitleText",
				"Text"
			});
			this._activateTitle.SetThemeFont(ThemeFont.Title);
			this._activateOnline.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
			this._activateOnline.Cursor = Cursors.Hand;
			this._activateOnline.Location = new Point(16, 204);
			this._activateOnline.Name = "_activateOnline";
			this._activateOnline.SetShowFocusCues(false);
			this._activateOnline.Size = new Size(482, 36);
			this._activateOnline.TabIndex = 0;
			this._activateOnline.Text = "#UI_ActivateOnline";
			this._activateOnline.TextAlign = ContentAlignment.MiddleLeft;
			this._activateOnline.TextImageRelation = TextImageRelation.ImageBeforeText;
			this._activateOnline.UseVisualStyleBackColor = false;
			this._activateOnline.Click += this._activateOnline_Click;
			this._activateManually.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
			this._activateManually.Cursor = Cursors.Hand;
			this._activateManually.Location = new Point(16, 256);
			this._activateManually.Name = "_activateManually";
			this._activateManually.SetShowFocusCues(false);
			this._activateManually.Size = new Size(482, 36);
			this._activateManually.TabIndex = 1;
			this._activateManually.Text = "#UI_ActivateManually";
			this._activateManually.TextAlign = ContentAlignment.MiddleLeft;
			this._activateManually.TextImageRelation = TextImageRelation.ImageBeforeText;
			this._activateManually.UseVisualStyleBackColor = false;
			this._activateManually.Click += this._activateManually_Click;
			this._notice.Location = new Point(16, 50);
			this._notice.Name = "_notice";
			this._notice.Size = new Size(482, 54);
			this._notice.TabIndex = 0;
			this._notice.SetThemeFont(ThemeFont.Medium);
			this._requiredSummary.Location = new Point(13, 367);
			this._requiredSummary.Name = "_requiredSummary";
			this._requiredSummary.Size = new Size(482, 17);
			this._requiredSummary.TabIndex = 15;
			this._requiredSummary.Text = "#UI_AboutActivationRequiredSimpleSummary";
			this._requiredSummary.TextAlign = ContentAlignment.MiddleLeft;
			this._newSerial.Location = new Point(21, 309);
			this._newSerial.Name = "_newSerial";
			this._newSerial.Size = new Size(261, 16);
			this._newSerial.TabIndex = 17;
			this._newSerial.Text = "#UI_EnterNewSerialActivation";
			this._newSerial.SetLinkUrl("#");
			this._newSerial.Click += this._newSerial_Click;
			this._moreAboutActivationLink.Location = new Point(13, 392);
			this._moreAboutActivationLink.Name = "_moreAboutActivationLink";
			this._moreAboutActivationLink.Size = new Size(482, 17);
			this._moreAboutActivationLink.TabIndex = 18;
			this._moreAboutActivationLink.Text = "#UI_TellMeMoreActivation";
			this._moreAboutActivationLink.TextAlign = ContentAlignment.MiddleLeft;
			this._moreAboutActivationLink.SetLinkUrl("#");
			this._moreAboutActivationLink.Click += this._moreAboutActivationLink_Click;
			this._registrationPanel.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
			this._registrationPanel.BackColor = Color.Transparent;
			this._registrationPanel.BackgroundImageLayout = ImageLayout.None;
			this._registrationPanel.Controls.Add(this._nicknameLabel);
			this._registrationPanel.Controls.Add(this._nicknameText);
			this._registrationPanel.Location = new Point(13, 106);
			this._registrationPanel.Name = "_registrationPanel";
			this._registrationPanel.SetFrosted(true);
			this._registrationPanel.Size = new Size(488, 87);
			this._registrationPanel.TabIndex = 19;
			this._nicknameLabel.AutoSize = true;
			this._nicknameLabel.Location = new Point(15, 15);
			this._nicknameLabel.Name = "_nicknameLabel";
			this._nicknameLabel.Size = new Size(164, 15);
			this._nicknameLabel.TabIndex = 2;
			this._nicknameLabel.Text = "#UI_ActivationNicknameNote";
			this._nicknameText.Location = new Point(15, 37);
			this._nicknameText.Name = "_nicknameText";
			this._nicknameText.Size = new Size(458, 23);
			this._nicknameText.TabIndex = 1;
			this.AutoScaleDimensions = new SizeF(96f, 96f);
			this.Name = "ActivationPanel";
			this.SidePanel.ResumeLayout(false);
			this.BodyPanel.ResumeLayout(false);
			this._registrationPanel.ResumeLayout(false);
			this._registrationPanel.PerformLayout();
			this.ResumeLayout(false);
		}

		protected internal override void OnSessionLoaded(LicenseContext context)
		{
			base.OnSessionLoaded(context);
			ActivationLimit activationLimit = this.License as ActivationLimit;
			if (activationLimit.method_41() != null)
			{
				this.Logo = Toolbox.GetExternalImage(activationLimit.method_41(), context);
			}
			this._notice.Text = Localizer.smethod_0("UI_ActivationNotice", new object[]
			{
				this.HostForm.LicenseSession.method_21().Product
			});
			this._activateTitle.Text = Localizer.smethod_0("UI_ActivateTitle", new object[]
			{
				this.HostForm.LicenseSession.method_21().Product
			});
			this._nicknameText.Font = this.HostForm.ExtraLargeFont;
			// An InvalidOperationException while reading profiles is swallowed, and the nickname
			// box then keeps whatever text it already had.
			try
			{
				ActivationProfileCollection profiles = activationLimit.method_66();
				// Prefers the nickname stored on the first profile and falls back to the machine
				// name when there are no profiles or that profile has no nickname.
				if (profiles.Count > 0 && profiles[0].GetNickname() != null)
				{
					this._nicknameText.Text = profiles[0].GetNickname();
				}
				else
				{
					this._nicknameText.Text = Environment.MachineName;
				}
			}
			catch (InvalidOperationException)
			{
			}
			this._activateOnline.Image = IconLibrary.GetActivateIcon();
			this._activateManually.Image = IconLibrary.GetActivateIcon();
			this._requiredSummary.Image = IconLibrary.GetSmallInfoIcon();
			this._moreAboutActivationLink.Image = IconLibrary.GetSmallInfoIcon();
			this._newSerial.Visible = activationLimit.imethod_4().method_33();
			// With no online option, the manual button moves up 52 pixels, from 256 to 204, taking
			// the hidden online button's place.
			if (activationLimit.imethod_2().Count == 0)
			{
				this._activateOnline.Enabled = false;
				this._activateOnline.Visible = false;
				this._activateManually.Top -= 52;
			}
			// Manual activation is hidden when method_45 is false or method_44 is true.
			if (!activationLimit.method_45() || activationLimit.method_44())
			{
				this._activateManually.Enabled = false;
				this._activateManually.Visible = false;
			}
		}

		protected internal override void InitializePanel()
		{
			ActivationLimit activationLimit = this.License as ActivationLimit;
			Button cancelButton = this.CreateDefaultButton("#UI_Cancel");
			cancelButton.Click += this.OnCancelClick;
			this.HostForm.CancelButton = cancelButton;
			this._remindLater = this.CreateDefaultButton("#UI_ActivateLater");
			this._remindLater.Click += this._remindLater_Click;
			// Remind-later exists only while method_56 allows it. When method_42 is positive, it
			// starts disabled with a countdown of that many seconds.
			if (!activationLimit.method_56(this.HostForm.LicenseSession))
			{
				this._remindLater.Visible = false;
				this._remindLater.Enabled = false;
			}
			else if (activationLimit.method_42() > 0)
			{
				// The timer is reused on later calls so the Tick handler is attached only once.
				if (this._countdownTimer == null)
				{
					this._countdownTimer = new System.Windows.Forms.Timer();
					this._countdownTimer.Tick += this._countdownTimer_Tick;
				}
				this._countdownTimer.Interval = 1000;
				this._secondsRemaining = activationLimit.method_42();
				this._countdownTimer.Start();
				this._remindLater.Enabled = false;
				this.AutoClose = false;
			}
			bool canExtend = false;
			int top = 0;
			// Cleared first so that calling this again does not duplicate the status rows.
			this._statusPanel.Controls.Clear();
			Limit[] limits = activationLimit.method_68("Unactivated").method_25();
			if (limits != null)
			{
				// The foreach casts every returned Limit to IExtendableLimit.
				foreach (IExtendableLimit extendable in limits)
				{
					int minimum;
					int maximum;
					int remaining;
					extendable.imethod_17(this.HostForm.LicenseSession, out minimum, out maximum, out remaining);
					string status;
					if ((status = extendable.imethod_16(this.HostForm.LicenseSession)) != null)
					{
						ShadowLabel shadowLabel = new ShadowLabel();
						shadowLabel.Width = this._statusPanel.Width;
						shadowLabel.Top = top;
						// Fewer than four limits get taller rows: 43 pixels scaled by DPI with a
						// medium font, otherwise 30. At a 1.5 factor, 43 becomes 64.
						if (limits.Length < 4)
						{
							shadowLabel.Height = (int)(43f * DpiScale.Factor.Height);
							shadowLabel.SetThemeFont(ThemeFont.Medium);
						}
						else
						{
							shadowLabel.Height = (int)(30f * DpiScale.Factor.Height);
						}
						shadowLabel.TextAlign = ContentAlignment.BottomLeft;
						shadowLabel.Text = status;
						shadowLabel.BackColor = Color.Transparent;
						this._statusPanel.Controls.Add(shadowLabel);
						top = shadowLabel.Bottom + 4;
						shadowLabel.BringToFront();
					}
					// A bar is drawn only when the limit reports a non-negative remaining count
					// and a positive maximum.
					if (remaining >= 0 && maximum > 0)
					{
						System.Windows.Forms.ProgressBar progressBar = new System.Windows.Forms.ProgressBar();
						progressBar.Width = this._statusPanel.Width;
						progressBar.Top = top;
						if (limits.Length < 4)
						{
							progressBar.Height = 24;
						}
						else
						{
							progressBar.Height = 16;
						}
						progressBar.Minimum = 0;
						// With minimum 0, maximum 30 and remaining 12, the bar runs from 0 to 30
						// and shows 18, the amount used.
						progressBar.Maximum = maximum - minimum;
						progressBar.Value = Math.Max(maximum - remaining, minimum);
						progressBar.Step = 1;
						progressBar.Style = ProgressBarStyle.Continuous;
						this._statusPanel.Controls.Add(progressBar);
						top = progressBar.Bottom + 4;
						progressBar.BringToFront();
					}
					// The extend button becomes possible if any limit reports it can be extended.
					canExtend |= extendable.imethod_9();
				}
			}
			this._extend.Visible = (canExtend && !activationLimit.method_43());
			this.AddLicenseAgreementLink();
		}

		protected internal override void OnVisibleChanged(bool visible)
		{
			base.OnVisibleChanged(visible);
			this.SelectNextControl(this._notice, true, true, true, true);
			// Because & binds tighter than &&, this reads (method_40 & visible) && isRunning.
			if (((ActivationLimit)this.License).method_40() & visible && this.isRunning)
			{
				this.ShowNotice("UI_ReactivationNotice", null, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
			}
		}

		protected virtual void RemindLater()
		{
			if (((ActivationLimit)this.License).method_56(this.HostForm.LicenseSession))
			{
				this.RequestTransition(ActivationChoice.Success);
			}
		}

		protected virtual void ActivateOnline()
		{
			// The nickname is stored in the session under "MachineName" before the action runs, so
			// the action can pick it up.
			this.HostForm.LicenseSession.method_7()["MachineName"] = this._nicknameText.Text;
			// Results other than Failure or Success leave the panel where it is.
			this.RunAction("ACTIVATEONLINE", delegate(ActivationChoice result)
			{
				switch (result)
				{
					case ActivationChoice.Failure:
						this.RequestTransition(ActivationChoice.Failure);
						break;
					case ActivationChoice.Success:
						this.RequestTransition(ActivationChoice.Success);
						break;
				}
			}, false);
		}

		protected virtual void ActivateManually()
		{
			this.HostForm.LicenseSession.method_7()["MachineName"] = this._nicknameText.Text;
			this.RunAction("ACTIVATEMANUALLY", delegate(ActivationChoice result)
			{
				switch (result)
				{
					case ActivationChoice.Failure:
						this.RequestTransition(ActivationChoice.Failure);
						break;
					case ActivationChoice.Success:
						this.RequestTransition(ActivationChoice.Success);
						break;
				}
			}, false);
		}

		protected virtual void ExtendLicense()
		{
			// The EXTEND action runs only when method_24(true) returns at least one limit.
			Limit[] limits = ((ActivationLimit)this.License).method_68("Unactivated").method_24(true);
			if (limits != null && limits.Length != 0)
			{
				this.RunAction("EXTEND", delegate(ActivationChoice result)
				{
					switch (result)
					{
						case ActivationChoice.Failure:
							this.RequestTransition(ActivationChoice.Failure);
							break;
						case ActivationChoice.Success:
							// A successful extension stays on this panel and re-checks whether
							// remind-later is now allowed.
							this._remindLater.Enabled = ((ActivationLimit)this.License).method_56(this.HostForm.LicenseSession);
							break;
					}
				});
				return;
			}
		}

		protected virtual void ShowMoreInfo()
		{
			this.RunAction("ACTIVATEOINFO", null);
		}

		private void _countdownTimer_Tick(object sender, EventArgs e)
		{
			// Ticks every second. A count of 3 shows "(2)", then "(1)", and on the third tick
			// stops the timer and restores the plain label.
			this._secondsRemaining--;
			if (this._secondsRemaining > 0)
			{
				this._remindLater.Text = string.Format("{0} ({1})", Localizer.smethod_0("UI_ActivateLater", new object[0]), this._secondsRemaining);
				return;
			}
			this._countdownTimer.Stop();
			// Re-enabled only if method_56 still allows reminding later.
			this._remindLater.Enabled = ((ActivationLimit)this.License).method_56(this.HostForm.LicenseSession);
			this._remindLater.Text = Localizer.smethod_0("UI_ActivateLater", new object[0]);
			this.AutoClose = true;
		}

		private void _remindLater_Click(object sender, EventArgs e)
		{
			this.RemindLater();
		}

		private void OnCancelClick(object sender, EventArgs e)
		{
			this.RequestTransition(ActivationChoice.Failure);
		}

		private void _extend_Click(object sender, EventArgs e)
		{
			this.ExtendLicense();
		}

		private void _moreAboutActivationLink_Click(object sender, EventArgs e)
		{
			this.ShowMoreInfo();
		}

		private void _activateOnline_Click(object sender, EventArgs e)
		{
			this.ActivateOnline();
		}

		private void _activateManually_Click(object sender, EventArgs e)
		{
			this.ActivateManually();
		}

		protected internal override void ApplyTheme()
		{
			base.ApplyTheme();
			this._activateOnline.Font = this.HostForm.LargeFont;
			this._activateManually.Font = this.HostForm.LargeFont;
		}

		protected internal override void OnHotKeyPressed(object sender, KeyEventArgs e)
		{
			switch (e.KeyCode)
			{
			case Keys.F6:
				e.Handled = true;
				// F6 goes straight to ExtendLicense, which does its own check that there are
				// limits to extend.
				this._extend_Click(this._extend, EventArgs.Empty);
				break;
			case Keys.F7:
				// F7 triggers manual activation only when method_45 allows it.
				if (((ActivationLimit)this.License).method_45())
				{
					this._activateManually_Click(this._activateManually, EventArgs.Empty);
				}
				break;
			}
			// The base handler still runs after either key is handled here.
			base.OnHotKeyPressed(sender, e);
		}

		private void _newSerial_Click(object sender, EventArgs e)
		{
			this.ForceOnlineSync();
		}

		private BufferedPanel _statusPanel;

		private Button _extend;

		private ShadowLabel _activateTitle;

		private SkinnedButton _activateManually;

		private SkinnedButton _activateOnline;

		private Button _remindLater;

		private ShadowLabel _notice;

		private ShadowLabel _newSerial;

		private ShadowLabel _moreAboutActivationLink;

		private SkinnedPanel _registrationPanel;

		private Label _nicknameLabel;

		private TextBox _nicknameText;

		private ShadowLabel _requiredSummary;

		private System.Windows.Forms.Timer _countdownTimer;

		private int _secondsRemaining;
	}
}
