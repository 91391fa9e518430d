/*
 * Builds the page in two steps. OnSessionLoaded lays out a notice, a caption and a serial box
 * whose mask and characters come from the licence objects, and InitializePanel adds Cancel and
 * Upgrade. The work is in OnUpgradeClicked, which looks up the upgrade limit for the typed serial
 * and lets that limit decide.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DeployLX.Licensing.v5;
using LicenseAttributes;
using LimitEvents;
using Localization;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// Asks for the upgrade serial, the serial number of the product the licence upgrades. One that
	/// an upgrade limit of the licence takes is applied and joins the registration's values (Upgrade
	/// closes with const_1); one that none takes is refused with a notice. Cancel goes back.
	/// </summary>
	internal sealed class UpgradePanel : SplitPanel
	{
		private readonly SecureLicense license;
		private readonly LicenseCodeTextBox serial = new LicenseCodeTextBox();

		public UpgradePanel(SecureLicense license, Form1 limit) : base(limit)
		{
			this.license = license;
		}

		protected internal override void OnSessionLoaded(LicenseContext context)
		{
			base.OnSessionLoaded(context);
			ThemeLabel notice = new ThemeLabel { Text = Localizer.smethod_0("UI_UpgradeNotice", context.Settings.Product), BackColor = Color.Transparent };
			notice.SetThemeFont(ThemeFont.Medium);
			notice.SetBounds(16, 16, 466, 64);
			ThemeLabel label = new ThemeLabel { Text = Localizer.GetString("UI_UpgradeSerialNumber"), BackColor = Color.Transparent };
			label.SetThemeFont(ThemeFont.Bold);
			label.SetBounds(16, 88, 466, 20);
			this.serial.SetMask(((Form1)License).GetSerialNumberMask());
			this.serial.SetCharacters(this.license.method_30().method_12());
			this.serial.SetUpperCase(true);
			this.serial.Font = HostForm.CodeFont;
			this.serial.Name = "_upgradeSerial";
			// Stacked top to bottom: notice at 16 to 80, caption at 88 to 108, serial box at 112
			// to 135.
			this.serial.SetBounds(16, 112, 466, 23);
			BodyPanel.Controls.Add(notice);
			BodyPanel.Controls.Add(label);
			BodyPanel.Controls.Add(this.serial);
		}

		protected internal override void InitializePanel()
		{
			ShowMessage("UI_UpgradeTitle", null);
			Button cancel = CreateDefaultButton("#UI_Cancel");
			cancel.Click += new EventHandler(OnCancelClicked);
			HostForm.CancelButton = cancel;
			Button upgrade = CreateButton("#UI_Upgrade", -1);
			upgrade.Click += new EventHandler(OnUpgradeClicked);
			// Enter runs Upgrade and Escape runs Cancel.
			HostForm.AcceptButton = upgrade;
		}

		private void OnUpgradeClicked(object sender, EventArgs e)
		{
			LicenseContext context = HostForm.LicenseSession;
			// Trimmed so that spaces around a pasted serial do not make it fail.
			string text = this.serial.Text.Trim();
			UpgradeLimit upgrade = ((Form1)License).FindUpgradeLimit(context, this.license, text);
			// No matching limit, or one whose ApplyUpgradeSerial refuses (it also reports the
			// masked serial to the session), ends at the same notice, and the page stays open.
			if (upgrade == null || !upgrade.ApplyUpgradeSerial(context, text))
			{
				ShowNotice("E_InvalidUpgradeSerial", null, MessageBoxButtons.OK, MessageBoxIcon.Hand);
				return;
			}
			// Stored only after the serial was applied, under the same name UpgradeLimit writes it
			// as.
			context.method_20().method_21()["upgradeSerialNumber"] = text;
			RequestTransition(ActivationChoice.const_1);
		}

		private void OnCancelClicked(object sender, EventArgs e)
		{
			// Cancel closes with const_2 and applies nothing.
			RequestTransition(ActivationChoice.const_2);
		}
	}
}
