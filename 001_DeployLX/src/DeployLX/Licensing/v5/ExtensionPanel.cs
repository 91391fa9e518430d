using System;
using System.Drawing;
using System.Windows.Forms;
using App.Collections;
using LicenseAttributes;
using LimitEvents;
using Localization;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// How to extend a trial: whether it has expired, the state of each limit under it that runs
	/// out, and the vendor to ask for more time. Back returns to the trial.
	/// </summary>
	internal sealed class ExtensionPanel : Control3
	{
		private readonly bool expired;
		private readonly Limit[] limits;

		public ExtensionPanel(bool expired, Limit[] limits) : base(null)
		{
			this.expired = expired;
			this.limits = limits;
		}

		protected internal override void OnSessionLoaded(LicenseContext context)
		{
			base.OnSessionLoaded(context);
			LicenseInfo vendor = context.Settings;
			string text = Localizer.smethod_0(this.expired ? "UI_ExtendExpired" : "UI_ExtendNotice", vendor.Company);
			foreach (IExtendableLimit limit in this.limits) text += Environment.NewLine + limit.imethod_16(context);
			foreach (string contact in new[] { vendor.Email, vendor.Phone, vendor.Website })
			{
				if (contact != null) text += Environment.NewLine + contact;
			}
			ThemeLabel label = new ThemeLabel { Text = text, BackColor = Color.Transparent };
			label.SetThemeFont(ThemeFont.Medium);
			label.SetBounds(24, 24, 636, 330);
			Controls.Add(label);
		}

		protected internal override void InitializePanel()
		{
			ShowMessage("UI_ExtendTitle", null);
			Button back = CreateDefaultButton("#UI_Back");
			back.Click += new EventHandler(OnBackClicked);
			HostForm.AcceptButton = back;
			HostForm.CancelButton = back;
		}

		private void OnBackClicked(object sender, EventArgs e)
		{
			RequestTransition(ActivationChoice.const_2);
		}
	}
}
