/*
 * Shows an informational activation panel with a product summary, an optional "activation
 * required" notice and a stack of bulleted info lines, ending with an OK button that requests a
 * Success transition. The constructor's showRequired flag decides whether the required icon, title
 * and summary are shown and filled. OnSessionLoaded fills the texts after the session exists.
 * AddInfoLine stacks each bullet below the summary through _lineOffset, which grows with every
 * call, so the lines appear in call order.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using LicenseAttributes;
using LimitEvents;
using Localization;

namespace DeployLX.Licensing.v5
{
	internal class ActivationInfoPanel : SplitPanel
	{
		public ActivationInfoPanel(ActivationLimit limit, bool showRequired) : base(limit)
		{
			this.InitializeComponent();
			this._requiredIcon.Visible = showRequired;
			this._requiredSummary.Visible = showRequired;
			// Kept so OnSessionLoaded fills the required icon and summary only when they are
			// visible.
			this._showRequired = showRequired;
			this._requiredTitle.Visible = showRequired;
		}

		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this._activateTitle = new ShadowLabel();  
			this._summaryNotice = new ShadowLabel();  
			this._requiredSummary = new ShadowLabel();  
			this._requiredTitle = new ShadowLabel();  
			this._requiredIcon = new BufferedPictureBox();  
			this.BodyPanel.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this._requiredIcon)).BeginInit();
			this.SuspendLayout();
			this.SidePanel.Location = new Point(0, 0);
			this.SidePanel.Size = new Size(170, 421);
			this.BodyPanel.Controls.Add(this._requiredIcon);
			this.BodyPanel.Controls.Add(this._requiredSummary);
			this.BodyPanel.Controls.Add(this._summaryNotice);
			this.BodyPanel.Controls.Add(this._requiredTitle);
			this.BodyPanel.Controls.Add(this._activateTitle);
			this.BodyPanel.Location = new Point(170, 0);
			this.BodyPanel.Size = new Size(514, 421);
			this._activateTitle.Location = new Point(14, 16);
			this._activateTitle.Name = "_activateTitle";
			this._activateTitle.Size = new Size(482, 34);
			this._activateTitle.TabIndex = 1;
			this._activateTitle.Text = "#UI_AboutActivationTitle";
			this._activateTitle.SetColorNames(new string[]
			{
				"PanelTitleText",
				"Text"
			});
			this._summaryNotice.Location = new Point(16, 50);
			this._summaryNotice.Name = "_summaryNotice";
			this._summaryNotice.Size = new Size(482, 151);
			this._summaryNotice.TabIndex = 2;
			this._summaryNotice.SetThemeFont(ThemeFont.Medium);
			this._requiredSummary.Location = new Point(38, 356);
			this._requiredSummary.Name = "_requiredSummary";
			this._requiredSummary.Size = new Size(463, 52);
			this._requiredSummary.TabIndex = 2;
			this._requiredTitle.Location = new Point(38, 337);
			this._requiredTitle.Name = "_requiredTitle";
			this._requiredTitle.Size = new Size(463, 19);
			this._requiredTitle.TabIndex = 1;
			this._requiredTitle.Text = "#UI_AboutActivationRequiredTitle";
			this._requiredIcon.BackColor = Color.Transparent;
			this._requiredIcon.BackgroundImageLayout = ImageLayout.None;
			this._requiredIcon.Location = new Point(16, 340);
			this._requiredIcon.Name = "_requiredIcon";
			this._requiredIcon.SetSmooth(false);
			this._requiredIcon.Size = new Size(16, 16);
			this._requiredIcon.TabIndex = 3;
			this._requiredIcon.TabStop = false;
			this.AutoScaleDimensions = new SizeF(96f, 96f);
			this.IconName = "DefaultInfoIcon,DefaultIcon";
			this.Name = "ActivationInfoPanel";
			this.BodyPanel.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this._requiredIcon)).EndInit();
			this.ResumeLayout(false);
		}

		protected internal override void InitializePanel()
		{
			Button okButton = this.CreateDefaultButton("UI_OK");
			okButton.Click += this.OnOkClick;
			this.AddLicenseAgreementLink();
		}

		protected internal override void OnSessionLoaded(LicenseContext context)
		{
			this._summaryNotice.Text = Localizer.smethod_0("UI_AboutActivationSummary", new object[]
			{
				context.method_21().Product
			});
			ActivationLimit limit = this.License as ActivationLimit;
			if (this._showRequired)
			{
				this._requiredIcon.Image = IconLibrary.GetSmallInfoIcon();
				this._requiredSummary.Text = DeployLX.Licensing.v5.ActivationLimit.smethod_4(limit, context);
			}
			this.AddInfoLine(Localizer.smethod_0("UI_AboutActivationPrivacy", new object[0]));
			this.AddInfoLine(Localizer.smethod_0("UI_AboutActivationHardware", new object[0]));
			this.AddInfoLine(Localizer.smethod_0("UI_AboutActivationHardwareMajor", new object[0]));
			// Added last so the deactivation bullet, when method_46 allows it, sits below the
			// hardware bullets.
			if (limit.method_46())
			{
				this.AddInfoLine(Localizer.smethod_0("UI_AboutActivationDeactivate", new object[0]));
			}
		}

		private void AddInfoLine(string text)
		{
			ShadowLabel label = new ShadowLabel();
			label.Image = IconLibrary.GetBulletIcon();
			label.BackColor = Color.Transparent;
			label.ForeColor = this.GetThemeColor(Color.White, "Text", new string[0]);
			label.SetShadowOffset(new Point(0, -1));
			label.AutoSize = true;
			label.Text = text;
			label.TextAlign = ContentAlignment.TopLeft;
			// Width is capped at the body width minus 62, but AutoSize is still on, so a long line
			// can grow past the cap; the check below handles that.
			label.SetBounds(16, this._summaryNotice.Bottom + this._lineOffset, this.BodyPanel.Width - 62, 0);
			this.BodyPanel.Controls.Add(label);
			// A line wider than the cap is treated as wrapping to two lines. Its single-line
			// height is doubled (15 becomes 30) and its width is clamped back to the cap.
			if (label.Width > this.BodyPanel.Width - 62)
			{
				int height = label.Height;
				label.AutoSize = false;
				label.Height = height * 2;
				label.Width = this.BodyPanel.Width - 62;
			}
			// The next bullet moves down by this label's height plus a 4-pixel gap: a 30-pixel
			// label pushes the next one 34 pixels lower.
			this._lineOffset += label.Height + 4;
		}

		private void OnOkClick(object sender, EventArgs e)
		{
			this.RequestTransition(ActivationChoice.Success);
		}

		protected internal override void ApplyTheme()
		{
			base.ApplyTheme();
			this._activateTitle.Font = this.HostForm.LightTitleFont;
			this._requiredTitle.Font = this.HostForm.BoldLargeFont;
		}

		private bool _showRequired;

		private ShadowLabel _summaryNotice;

		private ShadowLabel _requiredSummary;

		private ShadowLabel _requiredTitle;

		private BufferedPictureBox _requiredIcon;

		private ShadowLabel _activateTitle;

		private int _lineOffset;
	}
}
