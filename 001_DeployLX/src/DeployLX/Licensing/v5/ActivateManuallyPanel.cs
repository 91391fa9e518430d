/*
 * Runs the manual activation page of the licensing UI, where the user reads the serial number and
 * machine code and types the activation code they were given. InitializePanel fills these from the
 * ActivationLimit held in License. It also swaps the designer's placeholder profiles for the
 * limit's ActivationProfile objects and wires Activate and Go Back as the form's default buttons.
 * Activate validates the typed code against the selected profile and requests the Activated
 * transition on success. Both copy buttons fill a template with the serial number, machine code
 * and profile text. OnBeforeShow and OnVisibleChanged refill an empty code box from a code saved
 * for the displayed machine code.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using App.Collections;
using Localization;
using LimitEvents;
using LicenseAttributes;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// Manual activation page. It shows the serial number and machine code, takes a typed
	/// activation code, and validates it against the selected machine profile.
	/// </summary>
	internal class ActivateManuallyPanel : SplitPanel
	{
		private ShadowLabel _activateTitle;

		private ShadowLabel _activateManuallyNotice;

		private SkinnedPanel _activationPanel;

		/// <summary>
		/// Masked entry box whose mask and allowed characters come from the limit in
		/// InitializePanel. Its Text is what gets validated and what a saved code is restored into.
		/// </summary>
		private LicenseCodeTextBox _activationCode;

		private ThemeLabel _serialNumber;

		private ThemeLabel _serialNumberLabel;

		private ThemeLabel _activationCodeLabel;

		private ThemeLabel _machineCodeLabel;

		/// <summary>
		/// Its displayed text is also the key, together with a profile, for looking up a saved
		/// activation code.
		/// </summary>
		private ThemeLabel _machineCode;

		private ThemeLabel _machineProfileLabel;

		private SkinnedButton _copyToClipboard;

		private SkinnedButton _copyToEmail;

		/// <summary>
		/// Holds ActivationProfile objects once InitializePanel has run. The selected item is the
		/// profile used for activation and the third value in copied details.
		/// </summary>
		private ComboBox _machineProfile;

		public ActivateManuallyPanel(ActivationLimit activationLimit) : base(activationLimit)
		{
			// SidePanel and BodyPanel already exist here, because the SplitPanel base constructor
			// builds them before this runs.
			this.InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}

		/// <summary>
		/// Builds the designer layout with placeholder content: "#UI_" texts, sample profile
		/// strings and a default mask. InitializePanel replaces the profiles, mask, characters and
		/// notice text with real values. Layout is suspended on all four containers until every
		/// child is added.
		/// </summary>
		private void InitializeComponent()
		{
			this._activateTitle = new ShadowLabel();
			this._activationPanel = new SkinnedPanel();
			this._machineProfile = new ComboBox();
			this._activationCode = new LicenseCodeTextBox();
			this._machineCodeLabel = new ThemeLabel();
			this._machineCode = new ThemeLabel();
			this._machineProfileLabel = new ThemeLabel();
			this._activationCodeLabel = new ThemeLabel();
			this._serialNumberLabel = new ThemeLabel();
			this._serialNumber = new ThemeLabel();
			this._activateManuallyNotice = new ShadowLabel();
			this._copyToClipboard = new SkinnedButton();
			this._copyToEmail = new SkinnedButton();
			base.SidePanel.SuspendLayout();
			base.BodyPanel.SuspendLayout();
			this._activationPanel.SuspendLayout();
			base.SuspendLayout();
			base.SidePanel.Controls.Add(this._copyToEmail);
			base.SidePanel.Controls.Add(this._copyToClipboard);
			base.SidePanel.Location = new Point(0, 0);
			base.SidePanel.Size = new Size(170, 421);
			base.SidePanel.TabIndex = 0;
			base.SidePanel.Controls.SetChildIndex(this._copyToClipboard, 0);
			base.SidePanel.Controls.SetChildIndex(this._copyToEmail, 0);
			base.BodyPanel.Controls.Add(this._activateManuallyNotice);
			base.BodyPanel.Controls.Add(this._activationPanel);
			base.BodyPanel.Controls.Add(this._activateTitle);
			base.BodyPanel.Location = new Point(170, 0);
			base.BodyPanel.Size = new Size(514, 421);
			this._activateTitle.AutoEllipsis = true;
			this._activateTitle.Location = new Point(14, 16);
			this._activateTitle.Name = "_activateTitle";
			this._activateTitle.Size = new Size(482, 34);
			this._activateTitle.TabIndex = 0;
			this._activateTitle.Text = "#UI_ActivateManuallyTitle";
			this._activateTitle.SetColorNames(new string[]
			{
				"PanelTitleText",
				"Text"
			});
			this._activateTitle.SetThemeFont(ThemeFont.Title);
			this._activationPanel.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
			this._activationPanel.BackColor = Color.Transparent;
			this._activationPanel.BackgroundImageLayout = ImageLayout.None;
			this._activationPanel.Controls.Add(this._machineProfile);
			this._activationPanel.Controls.Add(this._activationCode);
			this._activationPanel.Controls.Add(this._machineCodeLabel);
			this._activationPanel.Controls.Add(this._machineCode);
			this._activationPanel.Controls.Add(this._machineProfileLabel);
			this._activationPanel.Controls.Add(this._activationCodeLabel);
			this._activationPanel.Controls.Add(this._serialNumberLabel);
			this._activationPanel.Controls.Add(this._serialNumber);
			this._activationPanel.Location = new Point(13, 107);
			this._activationPanel.Name = "_activationPanel";
			this._activationPanel.SetFrosted(true);
			this._activationPanel.Size = new Size(488, 198);
			this._activationPanel.TabIndex = 0;
			this._machineProfile.DropDownStyle = ComboBoxStyle.DropDownList;
			this._machineProfile.Items.AddRange(new object[]
			{
				"1 (Laptop)",
				"2 (Desktop)",
				"3"
			});
			this._machineProfile.Location = new Point(327, 118);
			this._machineProfile.Name = "_machineProfile";
			this._machineProfile.Size = new Size(146, 23);
			this._machineProfile.TabIndex = 6;
			this._activationCode.BackColor = Color.White;
			this._activationCode.SetCharacters(null);
			this._activationCode.Location = new Point(15, 148);
			this._activationCode.SetMask("XSL2-CCCCC-CCCCC-CCCCC-CCCCC-CCCCC-CCCCC");
			this._activationCode.SetPromptColor(Color.FromArgb(200, 200, 200));
			this._activationCode.Name = "_activationCode";
			this._activationCode.SetPrompt(null);
			this._activationCode.Size = new Size(458, 23);
			this._activationCode.TabIndex = 1;
			this._machineCodeLabel.Location = new Point(15, 67);
			this._machineCodeLabel.Name = "_machineCodeLabel";
			this._machineCodeLabel.Size = new Size(300, 20);
			this._machineCodeLabel.TabIndex = 5;
			this._machineCodeLabel.Text = "#UI_MachineCode";
			this._machineCodeLabel.SetThemeFont(ThemeFont.Bold);
			this._machineCode.Location = new Point(28, 86);
			this._machineCode.Name = "_machineCode";
			this._machineCode.Size = new Size(445, 33);
			this._machineCode.TabIndex = 4;
			this._machineCode.SetColorNames(new string[]
			{
				"GlassPanelHighlightText",
				"GlassPanelText"
			});
			this._machineProfileLabel.Location = new Point(176, 121);
			this._machineProfileLabel.Name = "_machineProfileLabel";
			this._machineProfileLabel.Size = new Size(139, 20);
			this._machineProfileLabel.TabIndex = 0;
			this._machineProfileLabel.Text = "#UI_MachineProfile";
			this._machineProfileLabel.TextAlign = ContentAlignment.TopRight;
			this._activationCodeLabel.Location = new Point(15, 121);
			this._activationCodeLabel.Name = "_activationCodeLabel";
			this._activationCodeLabel.Size = new Size(191, 20);
			this._activationCodeLabel.TabIndex = 0;
			this._activationCodeLabel.Text = "#UI_ActivationCode";
			this._activationCodeLabel.SetThemeFont(ThemeFont.Bold);
			this._serialNumberLabel.Location = new Point(15, 15);
			this._serialNumberLabel.Name = "_serialNumberLabel";
			this._serialNumberLabel.Size = new Size(300, 20);
			this._serialNumberLabel.TabIndex = 1;
			this._serialNumberLabel.Text = "#UI_SerialNumber";
			this._serialNumberLabel.SetThemeFont(ThemeFont.Bold);
			this._serialNumber.Location = new Point(28, 34);
			this._serialNumber.Name = "_serialNumber";
			this._serialNumber.Size = new Size(445, 33);
			this._serialNumber.TabIndex = 0;
			this._serialNumber.SetColorNames(new string[]
			{
				"GlassPanelHighlightText",
				"GlassPanelText"
			});
			this._activateManuallyNotice.Location = new Point(16, 50);
			this._activateManuallyNotice.Name = "_activateManuallyNotice";
			this._activateManuallyNotice.Size = new Size(482, 54);
			this._activateManuallyNotice.TabIndex = 13;
			this._activateManuallyNotice.Text = "UI_ActivateManuallyNotice";
			this._activateManuallyNotice.SetThemeFont(ThemeFont.Medium);
			this._copyToClipboard.Location = new Point(20, 163);
			this._copyToClipboard.Name = "_copyToClipboard";
			this._copyToClipboard.SetShowFocusCues(false);
			this._copyToClipboard.Size = new Size(130, 25);
			this._copyToClipboard.TabIndex = 3;
			this._copyToClipboard.Text = "#UI_CopyToClipboard";
			this._copyToClipboard.UseVisualStyleBackColor = false;
			this._copyToClipboard.Click += this._copyToClipboard_Click;
			this._copyToEmail.Location = new Point(20, 194);
			this._copyToEmail.Name = "_copyToEmail";
			this._copyToEmail.SetShowFocusCues(false);
			this._copyToEmail.Size = new Size(130, 25);
			this._copyToEmail.TabIndex = 3;
			this._copyToEmail.Text = "#UI_CopyToEmail";
			this._copyToEmail.UseVisualStyleBackColor = false;
			this._copyToEmail.Click += this._copyToEmail_Click;
			this.AutoScaleDimensions = new SizeF(96f, 96f);
			this.IsReadOnly = true;
			base.Name = "ActivateManuallyPanel";
			base.SidePanel.ResumeLayout(false);
			base.BodyPanel.ResumeLayout(false);
			this._activationPanel.ResumeLayout(false);
			base.ResumeLayout(false);
		}

		protected internal override void OnSessionLoaded(LicenseContext context)
		{
			base.OnSessionLoaded(context);
			// License is expected to be an ActivationLimit, since every handler here dereferences
			// the cast result directly.
			ActivationLimit activationLimit = this.License as ActivationLimit;
			// The logo is replaced only when the limit supplies an image source; otherwise the
			// side panel keeps what it already shows.
			if (activationLimit.method_41() != null)
			{
				base.Logo = Toolbox.GetExternalImage(activationLimit.method_41(), context);
			}
			foreach (object obj in this._activationPanel.Controls)
			{
				ShadowLabel shadowLabel = obj as ShadowLabel;
				if (shadowLabel != null)
				{
					shadowLabel.SetShadow(this.HostForm.Shadow);
				}
			}
		}

		/// <summary>Populates the interface with data from the current limit.</summary>
		protected internal override void InitializePanel()
		{
			ActivationLimit activationLimit = this.License as ActivationLimit;
			// Uses method_31 when it is non-null and otherwise falls back to method_21.
			this._serialNumber.Text = ((activationLimit.imethod_4().method_31() == null) ? activationLimit.imethod_4().method_21() : activationLimit.imethod_4().method_31());
			this._serialNumber.Font = this.HostForm.CodeFont;
			// Over 36 characters, the text drops to a 10-point font of the same family so it fits
			// the 445-pixel-wide label.
			if (this._serialNumber.Text.Length > 36)
			{
				this._serialNumber.Font = new Font(this.HostForm.CodeFont.FontFamily, 10f);
			}
			this._machineCode.Font = this.HostForm.CodeFont;
			// Takes the first entry of method_37, so that list must not be empty.
			this._machineCode.Text = activationLimit.method_37()[0].method_22().method_1();
			// The machine code uses the same 36-character threshold as the serial number.
			if (this._machineCode.Text.Length > 36)
			{
				this._machineCode.Font = new Font(this.HostForm.CodeFont.FontFamily, 10f);
			}
			this._activationCode.Font = this.HostForm.CodeFont;
			this._activateManuallyNotice.Text = Localizer.smethod_0("UI_ActivateManuallyNotice", new object[]
			{
				this.HostForm.LicenseSession.method_21().Product
			});
			// Activate becomes the form's AcceptButton (Enter) and Go Back its CancelButton
			// (Escape).
			Button button = this.CreateDefaultButton("UI_Activate");
			button.Click += this.Activate_Click;
			this.HostForm.AcceptButton = button;
			button = this.CreateDefaultButton("UI_GoBack");
			button.Image = IconLibrary.GetLeftArrow();
			button.TextImageRelation = TextImageRelation.ImageBeforeText;
			button.Click += this.GoBack_Click;
			this.HostForm.CancelButton = button;
			// Replaces the designer's placeholder entries with the limit's own profiles.
			this._machineProfile.Items.Clear();
			foreach (ActivationProfile item in activationLimit.method_66())
			{
				this._machineProfile.Items.Add(item);
			}
			if (this._machineProfile.Items.Count > 0)
			{
				this._machineProfile.SelectedIndex = 0;
			}
			// A single profile is shown but cannot be changed. With none, SelectedItem stays null.
			this._machineProfile.Enabled = (this._machineProfile.Items.Count > 1);
			// The limit's mask and character set replace the designer defaults, so the box accepts
			// only codes in the limit's format.
			this._activationCode.SetMask(activationLimit.method_39());
			this._activationCode.SetCharacters(activationLimit.imethod_4().method_30().method_12());
			// Focus goes to the code box so the user can type immediately.
			this._activationCode.Select();
			this._activationCode.Focus();
			this.AddLicenseAgreementLink();
		}

		protected virtual void ActivateLicense()
		{
			ActivationLimit activationLimit = this.License as ActivationLimit;
			ActivationProfile activationProfile = this._machineProfile.SelectedItem as ActivationProfile;
			// Without a selected profile, activation does nothing and shows no notice.
			if (activationProfile == null)
			{
				return;
			}
			// A non-string MachineName value is passed on as null.
			activationProfile.SetNickname(this.HostForm.LicenseSession.method_7()["MachineName"] as string);
			// Validation receives the session, the box's current text and the chosen profile. On
			// failure the page stays open with a warning, and no transition is requested.
			if (!activationLimit.method_55(this.HostForm.LicenseSession, this._activationCode.Text, activationProfile))
			{
				this.ShowNotice("E_ActivationCodeInvalid", "UI_ValidationNoticeTitle", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			// Only reached after method_55 accepts the code.
			this.RequestTransition(ActivationChoice.Activated);
		}

		private void GoBack_Click(object sender, EventArgs e)
		{
			this.RequestTransition(ActivationChoice.GoBack);
		}

		private void Activate_Click(object sender, EventArgs e)
		{
			this.ActivateLicense();
		}

		private void _copyToClipboard_Click(object sender, EventArgs e)
		{
			// Assumes a profile is selected, because SelectedItem.ToString() is called
			// unconditionally here and in the e-mail handler.
			ClipboardHelper.CopyToClipboard(DataFormats.Text, TemplateEngine.FillTemplate("M_CopyActivation", ActivationLimit.EmailTemplateVariables, new string[]
			{
				this._serialNumber.Text,
				this._machineCode.Text,
				this._machineProfile.SelectedItem.ToString()
			}));
			this.ShowNotice("UI_DetailsCopied", "UI_DetailsCopiedTitle", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
		}

		private void _copyToEmail_Click(object sender, EventArgs e)
		{
			// The e-mail body template comes from the limit, while the clipboard text uses the
			// fixed M_CopyActivation template.
			string text = (this.License as ActivationLimit).method_47();
			// The three values fill SerialNumber, MachineCode and ReferenceId by position, so the
			// profile text becomes ReferenceId.
			if (!MailClient.ComposeMail(this.HostForm.LicenseSession.method_21().Email, null, Localizer.smethod_0("M_ActivationRequest", new object[0]), TemplateEngine.FillTemplate(text, ActivationLimit.EmailTemplateVariables, new string[]
			{
				this._serialNumber.Text,
				this._machineCode.Text,
				this._machineProfile.SelectedItem.ToString()
			}), null, null))
			{
				// A false result from ComposeMail shows an error notice with no title.
				this.ShowNotice("E_CouldNotCreateEmail", null, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}
		}

		protected internal override void OnVisibleChanged(bool visible)
		{
			base.OnVisibleChanged(visible);
			this._activationCode.Focus();
			this._activationCode.Select();
			// Runs on every visibility change and again before show. It only fills an empty box,
			// so typed input is not overwritten.
			this.RestoreSavedActivationCode();
		}

		/// <summary>
		/// Relies on InitializePanel having already run: the loop casts every combo item to
		/// ActivationProfile, and the designer's string entries would fail that cast.
		/// </summary>
		private void RestoreSavedActivationCode()
		{
			if (this._activationCode != null && this._activationCode.Text.Length == 0)
			{
				// The first profile with a saved code for this machine code wins and becomes the
				// selection.
				foreach (ActivationProfile activationProfile in this._machineProfile.Items)
				{
					// The saved code is looked up per profile and keyed by the machine code
					// currently shown. A null result means nothing is saved, so the next profile
					// is tried.
					string text = this.HostForm.LicenseSession.method_87(activationProfile, this._machineCode.Text);
					if (text != null)
					{
						try
						{
							// If the box rejects the saved text, the exception is ignored and the
							// profile is still selected.
							this._activationCode.Text = text;
						}
						catch (ArgumentOutOfRangeException)
						{
						}
						// The profile is selected even when the code box rejected the saved text.
						this._machineProfile.SelectedItem = activationProfile;
						break;
					}
				}
			}
		}

		protected internal override void OnBeforeShow()
		{
			base.OnBeforeShow();
			this.RestoreSavedActivationCode();
		}
	}
}
