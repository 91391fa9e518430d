/*
 * Collects registration details (name, organization, serial number and the limit's custom fields)
 * and submits them. OnSessionLoaded fills in the texts and builds the field rows. Each row is
 * appended by AddFieldRow at the running offset _nextRowTop inside the scrolling
 * _regControlsPanel, so rows appear in the order they are added. InitializePanel picks the buttons
 * from whether registration is mandatory, whether a trial applies, and whether another licence is
 * present. Register runs ValidateInput, CollectValues, a serial lookup and the upgrade check. It
 * then starts a background operation when the limit has no servers, or opens RegisterOnlinePanel
 * when it has some; the completion handlers turn the outcome into a transition, a notice or an
 * error report.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using LicenseEvents;
using LimitEvents;
using Localization;

namespace DeployLX.Licensing.v5
{
	internal class RegistrationPanel : SplitPanel
	{
		/// <summary>
		/// The three standard field controls are created in OnSessionLoaded, not in
		/// InitializeComponent, so they are null until the session has loaded; ValidateInput and
		/// CollectValues use them without a null check.
		/// </summary>
		private TextBox _nameTextBox;
		private TextBox _organizationTextBox;
		private LicenseCodeTextBox _serialNumberTextBox;
		/// <summary>
		/// Set by InitializePanel; TryRegister disables it while a background registration runs,
		/// and ResetBusyState enables it again.
		/// </summary>
		private Button _registerButton;
		
		private ShadowLabel _registerTitle;
		private SkinnedPanel _registrationPanel;
		private ShadowLabel _registrationNotice;
		/// <summary>
		/// Holds every field row. ValidateInput and CollectValues walk its controls, and the rows
		/// whose Tag is a CustomRegistrationField are the custom ones.
		/// </summary>
		private BufferedPanel _regControlsPanel;
		private ShadowLabel _privacyPolicyLink;
		private System.Windows.Forms.CheckBox _activateOption;
		/// <summary>
		/// Kept so that OnRegisterCompleted can read the operation's result once it calls back.
		/// </summary>
		private ExtensionOperation _registerOperation;
		/// <summary>
		/// Y offset of the next row inside _regControlsPanel. It starts at 0 and only AddFieldRow
		/// advances it, by each row's height plus a small gap.
		/// </summary>
		private int _nextRowTop;
		
		public RegistrationPanel(Form1 limit)
			: base(limit)
		{
			Guard.smethod_1(limit, "limit");
			this.InitializeComponent();
			// Redraws the whole controls panel after every scroll step.
			_regControlsPanel.Scroll += new ScrollEventHandler(_regControlsPanel_Scroll);
		}
		
		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}
		
		/// <summary>
		/// Designer layout. The registration panel starts 30 high and the controls panel 0 high;
		/// AddFieldRow grows them as rows are added. The Text values here are text keys that are
		/// resolved later.
		/// </summary>
		private void InitializeComponent()
		{
			this._registerTitle = new DeployLX.Licensing.v5.ShadowLabel();
			this._registrationPanel = new DeployLX.Licensing.v5.SkinnedPanel();
			this._regControlsPanel = new DeployLX.Licensing.v5.BufferedPanel();
			this._registrationNotice = new DeployLX.Licensing.v5.ShadowLabel();
			this._privacyPolicyLink = new DeployLX.Licensing.v5.ShadowLabel();
			this._activateOption = new System.Windows.Forms.CheckBox();
			this.SidePanel.SuspendLayout();
			this.BodyPanel.SuspendLayout();
			this._registrationPanel.SuspendLayout();
			this.SuspendLayout();
			// 
			// SidePanel
			// 
			this.SidePanel.Controls.Add(this._privacyPolicyLink);
			this.SidePanel.Location = new System.Drawing.Point(0, 0);
			this.SidePanel.Size = new System.Drawing.Size(170, 421);
			this.SidePanel.TabIndex = 0;
			this.SidePanel.Controls.SetChildIndex(this._privacyPolicyLink, 0);
			// 
			// BodyPanel
			// 
			this.BodyPanel.Controls.Add(this._activateOption);
			this.BodyPanel.Controls.Add(this._registrationNotice);
			this.BodyPanel.Controls.Add(this._registrationPanel);
			this.BodyPanel.Controls.Add(this._registerTitle);
			this.BodyPanel.Location = new System.Drawing.Point(170, 0);
			this.BodyPanel.Size = new System.Drawing.Size(514, 421);
			// 
			// _registerTitle
			// 
			this._registerTitle.Location = new System.Drawing.Point(14, 16);
			this._registerTitle.Name = "_registerTitle";
			this._registerTitle.Size = new System.Drawing.Size(482, 34);
			this._registerTitle.TabIndex = 0;
			this._registerTitle.Text = "UI_RegistrationTitle";
			this._registerTitle.SetColorNames(new string[] {
			"PanelTitleText",
			"Text"});
			// 
			// _registrationPanel
			// 
			this._registrationPanel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this._registrationPanel.BackColor = System.Drawing.Color.Transparent;
			this._registrationPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
			this._registrationPanel.Controls.Add(this._regControlsPanel);
			this._registrationPanel.Location = new System.Drawing.Point(13, 122);
			this._registrationPanel.Name = "_registrationPanel";
			this._registrationPanel.SetFrosted(true);
			this._registrationPanel.Size = new System.Drawing.Size(488, 30);
			this._registrationPanel.TabIndex = 0;
			// 
			// _regControlsPanel
			// 
			this._regControlsPanel.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
			| System.Windows.Forms.AnchorStyles.Left)
			| System.Windows.Forms.AnchorStyles.Right);
			this._regControlsPanel.AutoScroll = true;
			this._regControlsPanel.AutoScrollMargin = new System.Drawing.Size(0, 4);
			this._regControlsPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
			this._regControlsPanel.Location = new System.Drawing.Point(13, 13);
			this._regControlsPanel.Name = "_regControlsPanel";
			this._regControlsPanel.Size = new System.Drawing.Size(462, 0);
			this._regControlsPanel.TabIndex = 2;
			// 
			// _registrationNotice
			// 
			this._registrationNotice.Location = new System.Drawing.Point(16, 50);
			this._registrationNotice.Name = "_registrationNotice";
			this._registrationNotice.Size = new System.Drawing.Size(482, 64);
			this._registrationNotice.TabIndex = 13;
			this._registrationNotice.Text = "UI_RegistrationNotice";
			this._registrationNotice.SetThemeFont(DeployLX.Licensing.v5.ThemeFont.Medium);
			// 
			// _privacyPolicyLink
			// 
			this._privacyPolicyLink.Location = new System.Drawing.Point(20, 146);
			this._privacyPolicyLink.Name = "_privacyPolicyLink";
			this._privacyPolicyLink.Size = new System.Drawing.Size(130, 18);
			this._privacyPolicyLink.TabIndex = 5;
			this._privacyPolicyLink.Text = "#UI_PrivacyPolicy";
			this._privacyPolicyLink.AddClickHandler(new System.EventHandler(this.PrivacyPolicyLink_Click));
			// 
			// _activateOption
			// 
			this._activateOption.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this._activateOption.BackColor = System.Drawing.Color.Transparent;
			this._activateOption.Location = new System.Drawing.Point(24, 158);
			this._activateOption.Name = "_activateOption";
			this._activateOption.Size = new System.Drawing.Size(430, 17);
			this._activateOption.TabIndex = 14;
			this._activateOption.Text = "#UI_ActivateAutoOnline";
			this._activateOption.UseVisualStyleBackColor = false;
			// 
			// RegistrationPanel
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.Name = "RegistrationPanel";
			this.SidePanel.ResumeLayout(false);
			this.BodyPanel.ResumeLayout(false);
			this._registrationPanel.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		
		/// <inheritdoc/>
		protected internal override void OnSessionLoaded(LicenseAttributes.LicenseContext context)
		{
			base.OnSessionLoaded(context);
			Form1 limit = this.License as Form1;
			if (limit.GetLogoResource() != null)
				this.Logo = Toolbox.GetExternalImage(limit.GetLogoResource(), context);
			
			// At this point the title still holds the key set in InitializeComponent; it is passed
			// with the product's name to get the shown title.
			_registerTitle.Text = Localizer.smethod_0(_registerTitle.Text, this.HostForm.LicenseSession.method_21().Product);
			// A mandatory registration always gets the mandatory notice, whatever trial exists.
			if (limit.IsMandatory()) {
				_registrationNotice.Text = Localizer.smethod_0("UI_RegistrationMandatoryNotice", this.HostForm.LicenseSession.method_21().Product);
			} else {
				// If a TrialLimit exists, an active trial gets the "or trial" notice and an
				// inactive one gets the mandatory notice. Without a TrialLimit the plain notice
				// is used.
				TrialLimit trialLimit = limit.imethod_4().method_22().method_14(typeof(TrialLimit), true) as TrialLimit;
				if (trialLimit != null) {
					if (trialLimit.IsTrialActive(this.HostForm.LicenseSession))
						_registrationNotice.Text = Localizer.smethod_0("UI_RegistrationOrTrialNotice", this.HostForm.LicenseSession.method_21().Product);
					else _registrationNotice.Text = Localizer.smethod_0("UI_RegistrationMandatoryNotice", this.HostForm.LicenseSession.method_21().Product);
				} else _registrationNotice.Text = Localizer.smethod_0("UI_RegistrationNotice", this.HostForm.LicenseSession.method_21().Product);
			}

			_regControlsPanel.AutoScroll = true;
			
			// The link is shown only when an address is given, resolved against the session;
			// otherwise it is hidden.
			if (limit.GetPrivacyPolicyAddress() != null) {
				_privacyPolicyLink.SetLinkUrl(Toolbox.ResolveUrl(limit.GetPrivacyPolicyAddress(), this.HostForm.LicenseSession).ToString());
				_privacyPolicyLink.Image = IconLibrary.GetPageIcon();
			} else _privacyPolicyLink.Visible = false;
			
			this._activateOption.Visible = limit.GetShowActivationOption();

			// The prefill values come from one of two session dictionaries, chosen by bool_0. Each
			// standard box reads its own key from them.
			LicenseValuesDictionary values = this.HostForm.LicenseSession.method_20().method_21();
			if (this.HostForm.LicenseSession.method_20().bool_0)
				values = this.HostForm.LicenseSession.method_20().method_22();
			_nameTextBox = new TextBox();
			_nameTextBox.Text = values["name"];
			this.AddFieldRow(_nameTextBox, "name", "UI_Name", limit.GetRequiredFields().ContainsIgnoreCase("Name"));
			_organizationTextBox = new TextBox();
			_organizationTextBox.Text = values["organization"];
			this.AddFieldRow(_organizationTextBox, "organization", "UI_Organization", limit.GetRequiredFields().ContainsIgnoreCase("Organization"));
			_serialNumberTextBox = new LicenseCodeTextBox();
			_serialNumberTextBox.SetMask(limit.GetSerialNumberMask());
			_serialNumberTextBox.SetCharacters(limit.imethod_4().method_30().method_12());
			_serialNumberTextBox.Font = this.HostForm.CodeFont;
			// The licence's own serial (method_31) wins; the saved "serialnumber" value is used
			// only when that is null.
			_serialNumberTextBox.Text = limit.imethod_4().method_31();
			if (limit.imethod_4().method_31() == null) _serialNumberTextBox.Text = values["serialnumber"];
			_serialNumberTextBox.SetUpperCase(true);
			this.AddFieldRow(_serialNumberTextBox, "serialNumber", "UI_SerialNumber", limit.GetRequiredFields().ContainsIgnoreCase("SerialNumber"));
			// Custom fields follow the three standard rows in the limit's order. AddCustomField
			// throws SecureLicenseException for a custom control that cannot be built.
			foreach (CustomRegistrationField field in limit.GetCustomFields()) this.AddCustomField(field);
		}
		
		/// <inheritdoc/>
		protected internal override void InitializePanel()
		{
			// Three button layouts. Mandatory gets Cancel and Register. When method_42 holds and
			// the session has no "ManualRegistration" entry, it gets Try and Register. Otherwise
			// the buttons depend on whether another licence qualifies.
			Form1 limit = this.License as Form1;
			if (limit.IsMandatory()) {
				Button button = this.CreateButton("UI_Cancel", 30);
				button.Click += new EventHandler(this.CancelButton_Click);
				this.HostForm.CancelButton = button;
				this._registerButton = this.CreateDefaultButton("UI_Register");
				this._registerButton.Click += new EventHandler(this.RegisterButton_Click);
				this.HostForm.AcceptButton = this._registerButton;
			} else if (limit.imethod_4().method_42() && (this.HostForm.LicenseSession.method_7()["ManualRegistration"] == null)) {
				Button button = this.CreateButton("UI_Try", 30);
				button.Click += new EventHandler(this.RegisterLaterButton_Click);
				this.HostForm.CancelButton = button;
				this._registerButton = this.CreateDefaultButton("UI_Register");
				this._registerButton.Click += new EventHandler(this.RegisterButton_Click);
				this.HostForm.AcceptButton = this._registerButton;
			} else {
				bool hasOtherLicense = false;
				// Set when any licence of the collection, other than this limit's own, passes
				// method_33 and fails method_35.
				foreach (SecureLicense license in limit.imethod_4().method_18().method_15())
					if (!license.method_35() && license.method_33() && (license != limit.imethod_4()))
						hasOtherLicense = true;
				if (hasOtherLicense) {
					Button button = this.CreateButton("UI_Cancel", 30);
					button.Click += new EventHandler(this.CancelButton_Click);
					this.HostForm.CancelButton = button;
				}
				// The second argument is 30 when Register is the first button placed, and 0 when
				// Cancel came before it.
				this._registerButton = this.CreateButton("UI_Register", hasOtherLicense ? 0 : 30);
				this._registerButton.Click += new EventHandler(this.RegisterButton_Click);
				this.HostForm.AcceptButton = this._registerButton;
				// Without another licence both Register Later and Don't Register are offered; the
				// form's cancel key maps to Register Later.
				if (!hasOtherLicense) {
					Button button = this.CreateDefaultButton("UI_RegisterLater");
					button.Click += new EventHandler(this.RegisterLaterButton_Click);
					this.HostForm.CancelButton = button;
					button = this.CreateDefaultButton("UI_DontRegister");
					button.Click += new EventHandler(this.DontRegisterButton_Click);
				}
			}
			
			// Buy Now appears only when the limit gives a purchase URL.
			if (limit.GetPurchaseUrl() != null) {
				Button button = this.CreateDefaultButton("UI_BuyNow");
				button.Click += new EventHandler(this.BuyNowButton_Click);
			}
			this.AddLicenseAgreementLink();
		}
		
		protected virtual void OpenPrivacyPolicy()
		{
			this.RunAction("PRIVACYPOLICY", null);
		}
		
		protected virtual void HandleDontRegister()
		{
			// The page goes back only when MarkRegistered returns true; otherwise it stays as it
			// is.
			if ((this.License as Form1).MarkRegistered(this.HostForm.LicenseSession))
				this.RequestTransition(ActivationChoice.GoBack);
		}
		
		protected virtual void HandleRegisterLater()
		{
			if ((this.License as Form1).ScheduleReminder(this.HostForm.LicenseSession))
				this.RequestTransition(ActivationChoice.GoBack);
		}
		
		/// <summary>
		/// The order matters. Input is validated first, then values are collected, then an unknown
		/// serial stops everything, and only then are the upgrade check and the actual registration
		/// reached.
		/// </summary>
		protected virtual void TryRegister()
		{
			if (!this.ValidateInput()) return;
			LicenseValuesDictionary values = this.CollectValues();
			Form1 limit = this.License as Form1;
			// An unknown serial gives the failure notice before any upgrade action or server call.
			if (limit.FindLicenseBySerial(this.HostForm.LicenseSession, this._serialNumberTextBox.Text) == null) {
				this.ShowNotice("E_InvalidSerialOrFailure", null, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
				return;
			}
			if (this.HandleUpgradeRequired(values)) return;
			// With no servers, registration runs as an operation whose completion goes to
			// OnRegisterCompleted. The Register button stays disabled, with a wait cursor, until
			// ResetBusyState runs. With servers, the values go to RegisterOnlinePanel and its
			// choice comes back to OnOnlineRegistrationComplete.
			if ((this.License as Form1).GetServers().Count == 0) {
				this._registerOperation = limit.BeginRegister(this.HostForm.LicenseSession, true, values, new EventHandler(OnRegisterCompleted));
				this._registerButton.Enabled = false;
				this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
			} else {
				this.NavigateTo(new RegisterOnlinePanel(limit, values), new ActivationCallback(this.OnOnlineRegistrationComplete));
			}
		}
		
		private void OnOnlineRegistrationComplete(ActivationChoice choice)
		{
			// GoBack from the online page counts as a failure and shows the notice. const_1,
			// const_2 and const_5 are passed on unchanged, and other choices change nothing. Each
			// case ends in ResetBusyState, run on the control's thread through Invoke.
			switch (choice) {
					case ActivationChoice.GoBack:
						ShowNotice("E_InvalidSerialOrFailure", null, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
						break;
					
					case ActivationChoice.const_1:
					case ActivationChoice.const_2:
					case ActivationChoice.const_5:
						RequestTransition(choice);
						break;
					
				}
			this.Invoke(new System.Windows.Forms.MethodInvoker(this.ResetBusyState));
		}
		
		private void OnUpgradeComplete(ActivationChoice choice)
		{
			// const_5 is passed on. const_1 runs TryRegister again from the start, validation and
			// serial lookup included. Any other choice is ignored.
			switch (choice) {
					
					case ActivationChoice.const_5:
						RequestTransition(ActivationChoice.const_5);
						break;
					
					case ActivationChoice.const_1:
						this.TryRegister();
						break;
					
				}
		}
		
		private void OnRegisterCompleted(object sender, EventArgs e)
		{
			// Canceled resets the busy state and shows the failure notice. const_2 becomes a
			// const_5 transition, and Valid becomes const_1.
			switch (this._registerOperation.method_3()) {
					case ValidationResult.Canceled:
						this.Invoke(new System.Windows.Forms.MethodInvoker(this.ResetBusyState), null);
						ShowNotice("E_InvalidSerialOrFailure", null, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
						break;
					
					case ValidationResult.const_2:
						this.RequestTransition(ActivationChoice.const_5);
						break;
					
					case ValidationResult.Valid:
						this.RequestTransition(ActivationChoice.const_1);
						break;
					
					// Any other result first offers the session's validation record to
					// OnBeforeErrorMessageShow handlers. When none handles it, an error report
					// page opens and the method returns without resetting the busy state. When one
					// does, the page only resets.
					default:
						LicenseEventArgs args = new LicenseEventArgs(this.License.imethod_4(), this.HostForm.LicenseSession, this.HostForm.LicenseSession.method_23());
						EventBroker.OnBeforeErrorMessageShow(args);
						if (!args.IsHandled()) {
							NavigateTo(new ErrorReportPanel(null, null, Localizer.smethod_0("E_CouldNotRegister"), new ValidationRecordCollection(new ValidationRecord[] { this.HostForm.LicenseSession.method_23() })), null);
							return;
						}
						this.Invoke(new System.Windows.Forms.MethodInvoker(this.ResetBusyState));
						break;
					
				}
		}
		
		/// <summary>
		/// Undoes the busy state that TryRegister set for the background operation.
		/// </summary>
		private void ResetBusyState()
		{
			this._registerButton.Enabled = true;
			this.Cursor = System.Windows.Forms.Cursors.Default;
		}
		
		/// <summary>
		/// Starts from the session's values dictionary and overwrites the standard keys and one key
		/// per tagged custom row. Blank text is stored as null through NormalizeValue, and a
		/// checkbox stores Checked.ToString(), which is "True" or "False".
		/// </summary>
		protected virtual LicenseValuesDictionary CollectValues()
		{
			LicenseValuesDictionary values = this.HostForm.LicenseSession.method_20().method_21();
			values["name"] = this.NormalizeValue(_nameTextBox.Text);
			values["organization"] = this.NormalizeValue(_organizationTextBox.Text);
			values["serialNumber"] = this.NormalizeValue(_serialNumberTextBox.Text);
			foreach (System.Windows.Forms.Control control in this._regControlsPanel.Controls) {
				CustomRegistrationField field = control.Tag as CustomRegistrationField;
				if (field != null)
					switch (field.GetFieldType()) {
							
							case CustomFieldType.Custom:
								(control as ICustomField).imethod_1(field.GetName(), values);
								break;
							
							case CustomFieldType.Checkbox:
								values[field.GetName()] = (control as System.Windows.Forms.CheckBox).Checked.ToString();
								break;
							
							case CustomFieldType.Password:
							case CustomFieldType.MultiLine:
							case CustomFieldType.Text:
								values[field.GetName()] = this.NormalizeValue((control as TextBox).Text);
								break;
							
						}
			}
			// "_autoactivate" is written only when the option is shown and ticked; otherwise this
			// method leaves the key untouched.
			if ((this.License as Form1).GetShowActivationOption() && this._activateOption.Checked)
				values["_autoactivate"] = "true";
			return values;
		}
		
		/// <summary>
		/// Trims the value; for example "  Ann  " gives "Ann", while "   " and null both give null.
		/// </summary>
		private string NormalizeValue(string value)
		{
			if (value == null) return null;
			value = value.Trim();
			if (value.Length == 0) return null;
			return value;
		}
		
		/// <summary>
		/// Returns true when the upgrade path has taken over and TryRegister must stop. It looks up
		/// the licence for the typed serial; only one with UpgradeLimit entries goes further.
		/// </summary>
		protected virtual bool HandleUpgradeRequired(LicenseValuesDictionary values)
		{
			SecureLicense targetLicense = (this.License as Form1).FindLicenseBySerial(this.HostForm.LicenseSession, this._serialNumberTextBox.Text);
			if (targetLicense != null) {
				Limit[] upgradeLimits = targetLicense.method_22().method_12(typeof(UpgradeLimit), true);
				if ((upgradeLimits != null) && (upgradeLimits.Length > 0)) {
					string upgradeSerial = values["upgradeSerialNumber"];
					// Without a given upgrade serial, the first non-empty one that an UpgradeLimit
					// supplies is taken.
					if (upgradeSerial == null) {
						foreach (UpgradeLimit upgradeLimit in upgradeLimits) {
							upgradeSerial = upgradeLimit.method_37(this.HostForm.LicenseSession);
							if ((upgradeSerial != null) && (upgradeSerial.Length > 0)) break;
						}
					}
					// The target licence is stored in the session in both branches, before the
					// serial decides which branch runs.
					this.HostForm.LicenseSession.method_7()["TargetLicense"] = targetLicense;
					if ((upgradeSerial != null) && (upgradeSerial.Length > 0))
						values["upgradeSerialNumber"] = upgradeSerial;
					else {
						// With no upgrade serial at all, the UPGRADE action runs and its choice
						// goes to OnUpgradeComplete.
						this.RunAction("UPGRADE", new ActivationCallback(this.OnUpgradeComplete));
						return true;
					}
				}
			}
			return false;
		}
		
		private void CancelButton_Click(object sender, EventArgs e)
		{
			this.RequestTransition(ActivationChoice.const_2);
		}
		
		private void BuyNowButton_Click(object sender, EventArgs e)
		{
			this.OpenProductPage();
		}
		
		private void _regControlsPanel_Scroll(object sender, System.Windows.Forms.ScrollEventArgs e)
		{
			this._regControlsPanel.Invalidate(false);
		}
		
		private void PrivacyPolicyLink_Click(object sender, EventArgs e)
		{
			this.OpenPrivacyPolicy();
		}
		
		private void DontRegisterButton_Click(object sender, EventArgs e)
		{
			this.HandleDontRegister();
		}
		
		private void RegisterLaterButton_Click(object sender, EventArgs e)
		{
			this.HandleRegisterLater();
		}
		
		private void RegisterButton_Click(object sender, EventArgs e)
		{
			this.TryRegister();
		}
		
		/// <inheritdoc/>
		protected internal override void OnVisibleChanged(bool visible)
		{
			base.OnVisibleChanged(visible);
			// Moves focus to the first control after the controls panel, and fills the serial when
			// the page becomes visible.
			this.SelectNextControl(this._regControlsPanel, true, true, true, true);
			if (visible) this.PrefillSerialNumber();
		}
		
		private void PrefillSerialNumber()
		{
			// Only an existing and still empty serial box is filled from the session, so a typed
			// or loaded serial is kept. An ArgumentOutOfRangeException raised by setting the text
			// is swallowed, leaving the box empty.
			if ((this._serialNumberTextBox != null) && (this._serialNumberTextBox.Text.Length == 0)) {
				string serial = this.HostForm.LicenseSession.method_86();
				if (serial != null)
					try { this._serialNumberTextBox.Text = serial; }
					catch (ArgumentOutOfRangeException) { }
			}
		}
		
		/// <inheritdoc/>
		protected internal override void OnBeforeShow()
		{
			base.OnBeforeShow();
			this.PrefillSerialNumber();
		}
		
		protected void AddFieldRow(System.Windows.Forms.Control control, string name, string labelKey, bool required)
		{
			if (labelKey != null) {
				// A labelled row takes the label's height plus 3 before its control. The required
				// marker is 8×8 beside the label's right edge and vertically centred; for example,
				// a label 16 high puts it 4 below the label's top.
				ThemeLabel label = new ThemeLabel() { Text = Localizer.smethod_0(labelKey), AutoSize = true, Location = new System.Drawing.Point(0, _nextRowTop), BackColor = Color.Transparent, Font = this.HostForm.BoldFont };
				this._regControlsPanel.Controls.Add(label);
				this._nextRowTop += label.Height + 3;
				if (required) {
					BufferedPictureBox requiredMarker = new BufferedPictureBox() { Image = IconLibrary.GetRequiredIcon() };
					requiredMarker.SetBounds(label.Right + 2, ((label.Height - 8) / 2) + label.Top, 8, 8);
					requiredMarker.BackColor = Color.Transparent;
					this._regControlsPanel.Controls.Add(requiredMarker);
				}
			}
			// The control spans the panel's full width and stretches with it; its name becomes the
			// row's name.
			control.SetBounds(0, this._nextRowTop, this._regControlsPanel.Width, control.Height);
			control.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			control.Name = name;
			// Controls still carrying the panel's own font get the extra-large font; a control
			// given a font beforehand keeps it.
			if (control.Font == this.Font) control.Font = this.HostForm.ExtraLargeFont;
			this._regControlsPanel.Controls.Add(control);
			this._nextRowTop += control.Height + 2;
			// The outer panel grows to the rows plus 32 scaled pixels, capped at 235 scaled. At a
			// scale of 1, rows reaching 150 make it 182 high; past 203 it stays at 235 and the
			// auto-scrolling controls panel takes the rest. The activation checkbox then follows 4
			// below it.
			this._registrationPanel.Height = Math.Min(this._nextRowTop + (int)(32f * DpiScale.Factor.Height), (int)(235f * DpiScale.Factor.Height));
			this._activateOption.Top = this._registrationPanel.Bottom + 4;
		}
		
		protected void AddCustomField(CustomRegistrationField field)
		{
			System.Windows.Forms.Control control = null;
			// Checkbox and Header rows add themselves without a label and return early. The other
			// types fall through to the shared tagging and labelled row at the end. A Header
			// carries no Tag, so validation and collection skip it.
			switch (field.GetFieldType()) {
					case CustomFieldType.Custom:
						// A custom type name is resolved to a type, which must create an
						// ICustomField that is also a Control; any failure throws the same
						// exception with the field's name.
						Type controlType = (field.GetCustomType() == null || field.GetCustomType().Length == 0) ? null : AssemblyVersionReader.FindType(field.GetCustomType(), false);
						if (controlType == null) throw new SecureLicenseException("E_CannotCreateCustomControl", new object[] { field.GetName() });
						ICustomField customField = Activator.CreateInstance(controlType) as ICustomField;
						if (customField == null) throw new SecureLicenseException("E_CannotCreateCustomControl", new object[] { field.GetName() });
						control = customField as System.Windows.Forms.Control;
						if (control == null) throw new SecureLicenseException("E_CannotCreateCustomControl", new object[] { field.GetName() });
						control.Font = this.HostForm.LargeFont;
						// The custom control is handed its field name and the session's values so
						// it can fill itself.
						customField.imethod_2(field.GetName(), this.HostForm.LicenseSession.method_20().method_21());
						break;
					
					case CustomFieldType.Text:
						control = new TextBox() { Font = this.HostForm.ExtraLargeFont };
						control.Text = this.HostForm.LicenseSession.method_20().method_21()[field.GetName()];
						break;
					
					case CustomFieldType.MultiLine:
						TextBox multiLineBox = new TextBox() { Font = this.HostForm.ExtraLargeFont, Multiline = true };
						// Makes the multi-line box four lines of its font high.
						multiLineBox.Height = multiLineBox.Font.Height * 4;
						multiLineBox.AcceptsReturn = true;
						multiLineBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
						control = multiLineBox;
						control.Text = this.HostForm.LicenseSession.method_20().method_21()[field.GetName()];
						break;
					
					case CustomFieldType.Checkbox:
						System.Windows.Forms.CheckBox checkBox = new System.Windows.Forms.CheckBox();
						checkBox.Text = field.GetDisplayName();
						checkBox.Font = this.HostForm.LargeFont;
						checkBox.BackColor = Color.Transparent;
						checkBox.Tag = field;
						// The box is ticked only when the stored value is exactly "true".
						checkBox.Checked = this.HostForm.LicenseSession.method_20().method_21()[field.GetName()] == "true";
						this.AddFieldRow(checkBox, field.GetName(), null, (this.License as Form1).GetRequiredFields().ContainsIgnoreCase(field.GetName()));
						return;
					
					case CustomFieldType.Header:
						ShadowLabel header = new ShadowLabel();
						header.Text = field.GetDisplayName();
						header.Font = this.HostForm.BoldLargeFont;
						header.Height = 24;
						header.TextAlign = ContentAlignment.BottomLeft;
						this.AddFieldRow(header, field.GetName(), null, false);
						return;
					
					case CustomFieldType.Password:
						control = new TextBox() { Font = this.HostForm.ExtraLargeFont };
						control.Text = this.HostForm.LicenseSession.method_20().method_21()[field.GetName()];
						(control as TextBox).PasswordChar = '●';
						break;
					
				}
			control.Tag = field;
			this.AddFieldRow(control, field.GetName(), field.GetDisplayName(), (this.License as Form1).GetRequiredFields().ContainsIgnoreCase(field.GetName()));
		}
		
		/// <inheritdoc/>
		protected internal override void ApplyTheme()
		{
			base.ApplyTheme();
			_registerTitle.Font = this.HostForm.LightTitleFont;
		}
		
		protected virtual bool ValidateInput()
		{
			Form1 limit = this.License as Form1;
			// Checks run in order: name, organization, serial number, then custom rows in panel
			// order. Required names are matched ignoring case. The first empty one gets a notice
			// and the focus, and the method returns false; whitespace-only text counts as empty.
			if (limit.GetRequiredFields().ContainsIgnoreCase("name") && (_nameTextBox.Text.Trim().Length == 0)) {
				ShowNotice(Localizer.smethod_0("UI_FieldRequiredNotice", Localizer.smethod_0("UI_Name")), null, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
				_nameTextBox.Select();
				return false;
			}
			if (limit.GetRequiredFields().ContainsIgnoreCase("organization") && (_organizationTextBox.Text.Trim().Length == 0)) {
				ShowNotice(Localizer.smethod_0("UI_FieldRequiredNotice", Localizer.smethod_0("UI_Organization")), null, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
				_organizationTextBox.Select();
				return false;
			}
			if (limit.GetRequiredFields().ContainsIgnoreCase("serialNumber") && (_serialNumberTextBox.Text.Trim().Length == 0)) {
				ShowNotice(Localizer.smethod_0("UI_FieldRequiredNotice", Localizer.smethod_0("UI_SerialNumber")), null, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
				_serialNumberTextBox.Select();
				return false;
			}
			foreach (System.Windows.Forms.Control control in _regControlsPanel.Controls) {
				CustomRegistrationField field = control.Tag as CustomRegistrationField;
				if ((field != null) && limit.GetRequiredFields().ContainsIgnoreCase(field.GetName())) {
					bool isFilled = true;
					switch (field.GetFieldType()) {
							case CustomFieldType.Custom:
								// A custom control decides for itself whether it is filled.
								isFilled = (control as ICustomField).imethod_0(field.GetName());
								break;
							
							case CustomFieldType.Checkbox:
								isFilled = (control as System.Windows.Forms.CheckBox).Checked;
								break;
							
							case CustomFieldType.Password:
							case CustomFieldType.MultiLine:
							case CustomFieldType.Text:
								isFilled = (control as TextBox).Text.Trim().Length > 0;
								break;
							
						}
					if (!isFilled) {
						ShowNotice(Localizer.smethod_0("UI_FieldRequiredNotice", Localizer.smethod_0(field.GetDisplayName())), null, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
						control.Select();
						return false;
					}
				}
			}
			return true;
		}
	}
}
