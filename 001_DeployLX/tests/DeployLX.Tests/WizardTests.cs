/*
 * Tests of the licence wizard, each opening it through a limit or a host call and driving it as a
 * user would. Most tests read a one-licence XML through the base class helpers, start the wizard
 * with ShowForm or Validate, and hand the session to a User whose steps run on a timer while the
 * form is up. A step returns true to move on; Check afterwards rethrows a step's failure and
 * asserts that every step was dequeued. Flags written to the persistent store are removed by the
 * base class's Dispose after each test.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;
using DeployLX.Licensing.v5;
using LicenseAttributes;
using LimitEvents;
using Xunit;

namespace DeployLX.Tests
{
	/// <summary>
	/// The jobs of the licence wizard, each through the limit that opens it, with a test user
	/// clicking as a person would.
	/// </summary>
	public class WizardTests : WizardTest
	{
		/// <summary>
		/// Trace: step one clicks Extend, giving ExtensionPanel; step two clicks Back to
		/// TrialPanel; step three clicks ContinueTrial, which closes the wizard with const_1. Each
		/// name is appended with a space before it, so pages reads "TrialPanel ExtensionPanel
		/// TrialPanel", and session.form is null once closed.
		/// </summary>
		[Fact]
		public void The_wizard_shows_a_page_moves_to_another_and_back_and_closes_with_the_users_choice()
		{
			TrialLimit trial = Limit<TrialLimit>("<Limit type=\"Trial\"><Limit type=\"Period\" days=\"30\" /></Limit>");
			LicenseContext session = Session();
			string pages = "";
			using (User user = new User(session,
				form => { pages += form.CurrentPage.GetType().Name; Button(form, "#UI_Extend").PerformClick(); return true; },
				form => { pages += " " + form.CurrentPage.GetType().Name; Button(form, "#UI_Back").PerformClick(); return true; },
				form => { pages += " " + form.CurrentPage.GetType().Name; Button(form, "#UI_ContinueTrial").PerformClick(); return true; }))
			{
				// ShowForm returns only once the wizard has closed; the user's timer works the
				// form in the meantime.
				Assert.Equal(ActivationChoice.const_1, trial.ShowForm(session, "DEFAULT"));
				user.Check();
			}
			Assert.Equal("TrialPanel ExtensionPanel TrialPanel", pages);
			Assert.Null(session.form);
		}

		[Fact]
		public void The_support_panel_opens_under_the_mouse_F8_copies_the_diagnostics_and_the_help_icon_asks_for_help()
		{
			TrialLimit trial = Limit<TrialLimit>("<Limit type=\"Trial\" />");
			LicenseContext session = Session();
			int collapsed = 0, expanded = 0, askedForHelp = 0;
			string phone = null, copied = null;
			// EventBroker is static, so the handler is removed in finally; otherwise it would
			// count help requests from later tests.
			EventHandler<LimitEventArgs> help = (sender, e) => askedForHelp++;
			EventBroker.HelpRequested += help;
			try
			{
				// The whole job is one step, so it all happens within a single tick while the
				// support panel is in a known state.
				using (User user = new User(session, form =>
				{
					Control support = Find<Control>(form, control => control.Name == "_supportPanel");
					collapsed = support.Height;
					// Mouse entry on the label is what expands the panel: collapsed it is 21 high,
					// afterwards more than 60.
					Raise(Find<Control>(form, control => control.Name == "_supportLabel"), "OnMouseEnter", EventArgs.Empty);
					expanded = support.Height;
					phone = Find<Label>(support, label => label.Text.StartsWith("+44")).Text;
					Button(form, "_helpIcon").PerformClick();
					Raise(form, "OnKeyDown", new KeyEventArgs(Keys.F8));
					// F8 puts the diagnostics on the clipboard, which is read straight away before
					// anything else can change it.
					copied = Clipboard.GetText();
					Button(form, "#UI_Exit").PerformClick();
					return true;
				}))
				{
					Assert.Equal(ActivationChoice.const_2, trial.ShowForm(session, "DEFAULT"));
					user.Check();
				}
			}
			finally
			{
				EventBroker.HelpRequested -= help;
			}
			Assert.Equal(21, collapsed);
			Assert.True(expanded > 60, "expanded to " + expanded);
			Assert.Equal("+44 20 7946 0000", phone);
			Assert.Equal(1, askedForHelp);
			Assert.StartsWith("[M_LicenseValidation, Normal] Licence validation (" + typeof(LicensedWidget).FullName + ")", copied);
			Assert.Contains("Type: " + typeof(LicensedWidget).AssemblyQualifiedName, copied);
		}

		[Fact]
		public void The_splash_shows_its_image_and_counts_down_before_Continue_and_the_first_time_only_mark_outlasts_the_run()
		{
			string image = Path.Combine(Path.GetTempPath(), "dlx-splash-" + Guid.NewGuid().ToString("N") + ".png");
			// A 64 by 40 image, so the size the PictureBox holds can be checked against it.
			using (Bitmap bitmap = new Bitmap(64, 40)) bitmap.Save(image, ImageFormat.Png);
			string license = License("<Limit type=\"Splash\" splashResource=\"" + image + "\" continueDelay=\"1\" showFirstTimeOnly=\"true\" />");
			SplashLimit splash = (SplashLimit)Licences.ReadLicense(license).GetLicenses()[0].GetLimits()[0];
			LicenseContext session = Session();
			Size shown = Size.Empty;
			bool waited = false;
			using (User user = new User(session,
				form =>
				{
					shown = Find<PictureBox>(form.CurrentPage, box => true).Image.Size;
					waited = !Button(form, "#UI_Continue").Enabled;
					return true;
				},
				form =>
				{
					Button next = Button(form, "#UI_Continue");
					if (!next.Enabled) return false;
					next.PerformClick();
					return true;
				}))
			{
				Assert.Equal(ValidationResult.Valid, splash.Validate(session));
				user.Check();
			}
			File.Delete(image);
			Assert.Equal(new Size(64, 40), shown);
			Assert.True(waited);
			Assert.False(splash.IsFormNeeded(session));

			// A fresh read of the same licence text has the same id; even after SetShown(false)
			// the form is not needed, so the first-time mark outlasts the limit object.
			SplashLimit nextRun = (SplashLimit)Licences.ReadLicense(license).GetLicenses()[0].GetLimits()[0];
			nextRun.SetShown(false);
			Assert.False(nextRun.IsFormNeeded(session));
		}

		[Fact]
		public void The_host_call_shows_the_running_trial_with_its_days_left_and_Continue_licenses_the_type()
		{
			string path = Licences.Save("<LicenseFile>" + License("<Limit type=\"Trial\"><Limit type=\"Period\" days=\"30\" /></Limit>") + "</LicenseFile>");
			LicenseContext seen = null;
			string daysLeft = null;
			try
			{
				// The session is created inside SecureLicenseManager.Validate, so no User can be
				// given it; this timer instead watches the first open form until it shows
				// TrialPanel, then stops so that it acts only once.
				using (Timer watch = new Timer { Interval = 50 })
				{
					watch.Tick += (sender, e) =>
					{
						SuperForm form = Application.OpenForms.Count > 0 ? Application.OpenForms[0] as SuperForm : null;
						if (form == null || !form.Visible || !(form.CurrentPage is TrialPanel)) return;
						watch.Stop();
						seen = form.LicenseSession;
						daysLeft = Find<Label>(form.CurrentPage, label => label.Text.EndsWith("days left")).Text;
						Button(form, "#UI_ContinueTrial").PerformClick();
					};
					watch.Start();
					using (License license = SecureLicenseManager.Validate(typeof(LicensedWidget), null, path, true))
					{
						// The key begins "T-" because the licence id comes from the License
						// helper.
						Assert.StartsWith("T-", license.LicenseKey);
					}
				}
			}
			finally
			{
				File.Delete(path);
			}
			Assert.NotNull(seen);
			Assert.Equal("30 of 30 days left", daysLeft);
		}

		[Fact]
		public void The_trial_page_opens_with_the_first_use_a_little_ahead_of_the_clock_and_no_more_days_left_than_the_trial_has()
		{
			TrialLimit trial = Limit<TrialLimit>("<Limit type=\"Trial\"><Limit type=\"Period\" days=\"30\" /></Limit>");
			// First use is set two hours ahead of the clock on the first entry of method_9(); the
			// page must still show 30 of 30 days and no more.
			trial.method_9()[0].SetPersistentData("FirstUse", DateTime.Now.AddHours(2).Ticks, PersistentDataLocationType.SharedOrUser);
			LicenseContext session = Session();
			string daysLeft = null;
			using (User user = new User(session, form =>
			{
				daysLeft = Find<Label>(form.CurrentPage, label => label.Text.EndsWith("days left")).Text;
				Button(form, "#UI_ContinueTrial").PerformClick();
				return true;
			}))
			{
				Assert.Equal(ActivationChoice.const_1, trial.ShowForm(session, "DEFAULT"));
				user.Check();
			}
			Assert.Equal("30 of 30 days left", daysLeft);
		}

		[Fact]
		public void A_licence_imported_into_the_licence_folder_is_used_at_the_next_start()
		{
			File.WriteAllText(Path.Combine(AppPaths.GetLicenseFolder(), "bought.lic"), "<LicenseFile><License id=\"BOUGHT\" /></LicenseFile>");

			// HostCall is given a trial licence file, yet returns "BOUGHT", the id of the licence
			// found in the licence folder.
			Assert.Equal("BOUGHT", Licences.HostCall("<LicenseFile>" + License("<Limit type=\"Trial\"><Limit type=\"Period\" days=\"30\" /></Limit>") + "</LicenseFile>"));
		}

		[Fact]
		public void An_expired_beta_shows_its_notice_with_the_update_link_and_is_refused()
		{
			BetaLimit beta = Limit<BetaLimit>("<Limit type=\"Beta\" shouldShowForm=\"true\" updateUrl=\"https://tessel.example/beta\"><Limit type=\"Period\" days=\"30\" /></Limit>");
			// First use 31 days back is one day past the 30-day period, so the beta has expired
			// and Validate refuses it.
			Start(beta.method_9()[0], 31);
			LicenseContext session = Session();
			string link = null;
			using (User user = new User(session, form =>
			{
				link = Find<ThemeLabel>(form.CurrentPage, label => label.GetLinkUrl() != null).GetLinkUrl();
				Button(form, "#UI_OK").PerformClick();
				return true;
			}))
			{
				Assert.Equal(ValidationResult.Invalid, beta.Validate(session));
				user.Check();
			}
			Assert.Equal("https://tessel.example/beta", link);
			// The expiry message, with its update URL, is the first sub-record of the session's
			// validation record.
			Assert.StartsWith("[E_BetaExpiredUrl, Low] This beta version has expired. A newer version is at https://tessel.example/beta", session.ValidationRecord.GetSubRecords()[0].ToString());
		}
	}
}
