/*
 * Checks, without showing any page, the rules the wizard's limits follow. The theory on trial
 * forms crosses the show-form option with expiry and earlier showing. Shown marks are set with
 * SetShown or SetPersistentData and read back, both through the same object and through a fresh
 * reading of the same licence text. Start moves a Period's first use back a given number of days,
 * which drives the expiry cases. The page a limit makes and validating again after a licence file
 * is reloaded are checked as well.
 */
using System;
using App.Collections;
using DeployLX.Licensing.v5;
using LicenseAttributes;
using Xunit;

namespace DeployLX.Tests
{
	/// <summary>
	/// The rules the wizard's limits rest on: when a form is due, the shown flags and what is kept
	/// from run to run, expiry, the pages a limit makes, and validating again. No form is shown.
	/// </summary>
	public class FormRuleTests : WizardTest
	{
		/// <summary>
		/// One context, made once for the class, shared by the tests that only ask limits
		/// questions.
		/// </summary>
		private static readonly LicenseContext NoForms = Licences.Context();

		/// <summary>
		/// Worked rows: FirstTimeAndExpires, not expired and never shown is due with state Valid;
		/// expired and already shown is still due, with state Expired.
		/// </summary>
		[Theory]
		[InlineData((int)ShowFormOption.Never, false, false, false, (int)DisplayMode.Valid)]
		[InlineData((int)ShowFormOption.Never, true, false, false, (int)DisplayMode.Expired)]
		[InlineData((int)ShowFormOption.Always, true, true, true, (int)DisplayMode.ShowForm)]
		[InlineData((int)ShowFormOption.FirstTimeAndExpires, false, false, true, (int)DisplayMode.Valid)]
		[InlineData((int)ShowFormOption.FirstTimeAndExpires, false, true, false, (int)DisplayMode.Valid)]
		[InlineData((int)ShowFormOption.FirstTimeAndExpires, true, true, true, (int)DisplayMode.Expired)]
		[InlineData((int)ShowFormOption.BeforeExpires, false, true, true, (int)DisplayMode.ShowForm)]
		[InlineData((int)ShowFormOption.BeforeExpires, true, false, false, (int)DisplayMode.Expired)]
		[InlineData((int)ShowFormOption.AfterExpires, false, false, false, (int)DisplayMode.Valid)]
		[InlineData((int)ShowFormOption.AfterExpires, true, true, true, (int)DisplayMode.ShowForm)]
		public void The_trial_form_is_due_by_its_show_form_option_the_expiry_and_the_first_showing(int option, bool expired, bool shownBefore, bool due, int state)
		{
			TrialLimit trial = Limit<TrialLimit>("<Limit type=\"Trial\" shouldShowForm=\"" + option + "\"><Limit type=\"Period\" days=\"30\" /></Limit>");
			// 31 days against a 30-day period puts the trial past its expiry.
			if (expired) Start(trial.method_9()[0], 31);
			// A persisted ShownOnce mark makes it look as if the form was shown in an earlier run.
			if (shownBefore) trial.SetPersistentData("ShownOnce", true, PersistentDataLocationType.SharedOrUser);

			Assert.Equal(due, trial.IsFormNeeded(NoForms));
			Assert.Equal((DisplayMode)state, trial.GetDisplayMode(NoForms));
		}

		[Fact]
		public void A_trial_form_shown_once_a_run_waits_for_the_next_run_and_stays_hidden_after_another_trials_form()
		{
			TrialLimit once = Limit<TrialLimit>("<Limit type=\"Trial\" />");
			TrialLimit always = Limit<TrialLimit>("<Limit type=\"Trial\" showOnce=\"false\" dontShowIfFormAlreadyShown=\"false\" />");
			LicenseContext session = Session();
			// SetShown marks both limits as shown in this run; only once, with the default
			// showOnce, stops being due.
			once.SetShown(true);
			always.SetShown(true);

			Assert.False(once.IsFormNeeded(session));
			Assert.True(always.IsFormNeeded(session));
			once.SetShown(false);
			Assert.True(once.IsFormNeeded(session));

			// After session.method_11(true), once is not due, while always, which sets
			// dontShowIfFormAlreadyShown to false, still is.
			session.method_11(true);
			Assert.False(once.IsFormNeeded(session));
			Assert.True(always.IsFormNeeded(session));
		}

		[Fact]
		public void Shown_marks_outlast_the_limit_that_wrote_them_and_a_splash_shows_once_a_run_unless_first_time_only()
		{
			string everyRun = License("<Limit type=\"Splash\" />");
			string firstTime = License("<Limit type=\"Splash\" showFirstTimeOnly=\"true\" />");
			SplashLimit splash = (SplashLimit)Licences.ReadLicense(everyRun).GetLicenses()[0].GetLimits()[0];
			SplashLimit first = (SplashLimit)Licences.ReadLicense(firstTime).GetLicenses()[0].GetLimits()[0];
			// A persisted SHOWN mark stops a first-time-only splash from being due.
			first.SetPersistentData("SHOWN", true, PersistentDataLocationType.SharedOrUser);

			Assert.True(splash.IsFormNeeded(NoForms));
			Assert.False(first.IsFormNeeded(NoForms));
			splash.SetShown(true);
			// A fresh reading of the same licence still sees the mark set through the first
			// object.
			SplashLimit reread = (SplashLimit)Licences.ReadLicense(everyRun).GetLicenses()[0].GetLimits()[0];
			Assert.True(reread.WasShown());
			Assert.False(reread.IsFormNeeded(NoForms));
			Assert.Equal(DisplayMode.Valid, reread.GetDisplayMode(NoForms));

			TrialLimit trial = Limit<TrialLimit>("<Limit type=\"Trial\" />");
			trial.SetShown(true);
			Assert.Equal(ValidationResult.Valid, trial.Validate(NoForms));
			// Validating the trial leaves ShownOnce persisted as true; false is only the default
			// the read falls back to.
			Assert.Equal(true, trial.method_24("ShownOnce", false, PersistentDataLocationType.SharedOrUser));
		}

		[Fact]
		public void A_period_counts_its_days_from_the_first_use_and_is_refused_once_they_pass_or_the_clock_goes_back()
		{
			PeriodLimit period = Limit<PeriodLimit>("<Limit type=\"Period\" days=\"30\" />");
			LicenseContext context = Licences.Context();
			Start(period, 10);
			int minimum, maximum, remaining;
			// Worked through: 10 days used out of 30 gives minimum 0, maximum 30 and 20 remaining.
			period.imethod_17(context, out minimum, out maximum, out remaining);

			Assert.Equal(ValidationResult.Valid, period.Validate(context));
			Assert.Equal(new[] { 0, 30, 20 }, new[] { minimum, maximum, remaining });
			Assert.Equal("20 of 30 days left", period.imethod_16(context));

			// At exactly 30 days the period counts as passed.
			Start(period, 30);
			Assert.Equal(ValidationResult.Invalid, period.Validate(context));
			Assert.Equal(DisplayMode.Expired, period.GetDisplayMode(context));
			Assert.Equal("The period has passed.", period.imethod_16(context));
			Assert.StartsWith("[E_PeriodExpired, Normal] The period of 30 days has passed. (Period)", context.ValidationRecord.GetSubRecords()[0].ToString());

			Start(period, 1);
			// A last use 3 days in the future makes the clock look set back, giving MaybeExpired
			// and a second record after the expiry record.
			period.SetPersistentData("LastUse", DateTime.Now.AddDays(3).Ticks, PersistentDataLocationType.SharedOrUser);
			Assert.Equal(DisplayMode.MaybeExpired, period.GetDisplayMode(context));
			Assert.Equal(ValidationResult.Invalid, period.Validate(context));
			Assert.StartsWith("[E_ClockSetBack, Normal]", context.ValidationRecord.GetSubRecords()[1].ToString());
		}

		[Fact]
		public void An_expired_trial_or_beta_is_refused_without_a_form_and_a_running_beta_passes()
		{
			TrialLimit trial = Limit<TrialLimit>("<Limit type=\"Trial\" shouldShowForm=\"0\"><Limit type=\"Period\" days=\"30\" /></Limit>");
			BetaLimit beta = Limit<BetaLimit>("<Limit type=\"Beta\"><Limit type=\"Period\" days=\"30\" /></Limit>");
			// The beta is validated before its start is moved back, so it passes here.
			Assert.Equal(ValidationResult.Valid, beta.Validate(NoForms));
			Start(trial.method_9()[0], 31);
			Start(beta.method_9()[0], 31);
			// A fresh context, so the two refusals are the first two sub-records.
			LicenseContext context = Licences.Context();

			Assert.Equal(ValidationResult.Invalid, trial.Validate(context));
			Assert.Equal(ValidationResult.Invalid, beta.Validate(context));
			Assert.StartsWith("[E_TrialExpired, Normal] The trial has expired. (Trial)", context.ValidationRecord.GetSubRecords()[0].ToString());
			// A beta's refusal is recorded at Low, unlike the trial's Normal.
			Assert.StartsWith("[E_BetaExpired, Low] This beta version has expired. (Beta)", context.ValidationRecord.GetSubRecords()[1].ToString());
		}

		[Fact]
		public void A_limit_makes_the_page_registered_for_a_name_its_own_page_or_the_licence_agreement_and_refuses_an_unknown_name()
		{
			SecureLicense license = Licences.ReadLicense(License("<LicenseAgreement>Use it kindly.</LicenseAgreement><Limit type=\"Trial\" />")).GetLicenses()[0];
			TrialLimit trial = (TrialLimit)license.GetLimits()[0];
			// Registering OwnPage for EXTEND makes GetPanel build it instead of the limit's own
			// page.
			trial.GetPanelOverrides()["EXTEND"] = typeof(OwnPage);

			Assert.IsType<TrialPanel>(trial.GetPanel("DEFAULT", NoForms));
			Assert.IsType<OwnPage>(trial.GetPanel("EXTEND", NoForms));
			Assert.Equal("Use it kindly.", Find<ThemeLabel>(trial.GetPanel("EULA", NoForms), label => true).Text);
			// A name with no page registered throws.
			Assert.Throws<ArgumentException>(() => trial.GetPanel("NOSUCHPAGE", NoForms));
		}

		[Fact]
		public void A_licence_asking_to_validate_again_is_validated_again_from_the_file_loaded_meanwhile()
		{
			LicenseContext context = Licences.Context();
			// Its version range of 99.0 refuses this assembly's version.
			LicenseFile refused = Licences.ReadLicense("<License id=\"R\"><Limit type=\"Version\" minimum=\"99.0\" maximum=\"99.0\" /></License>");
			LicenseFile valid = Licences.ReadLicense("<License id=\"V\"><Limit type=\"Runtime\" /></License>");
			SecureLicense asking = new SecureLicense();
			asking.GetLimits().Add(new Reload(context, valid));
			// The licence holding Reload goes first, so its Retry comes before the refusing limit
			// is checked.
			refused.GetLicenses().Insert(0, asking);

			// Validation starts over from the file that Reload loaded and ends Valid with licence
			// V.
			Assert.Equal(ValidationResult.Valid, context.ValidateLicenseFile(refused));
			Assert.Equal("V", context.GetValidLicense().LicenseKey);
		}

		private sealed class OwnPage : Control3
		{
			public OwnPage(Limit limit) : base(limit)
			{
			}
		}

		/// <summary>
		/// Loads another licence file and asks for Retry, as a page that imported one does.
		/// </summary>
		private sealed class Reload : Limit
		{
			private readonly LicenseContext context;
			private readonly LicenseFile file;

			public Reload(LicenseContext context, LicenseFile file)
			{
				this.context = context;
				this.file = file;
			}

			public override ValidationResult Validate(LicenseContext context)
			{
				// Loads into the context captured by the constructor, the one the test validates,
				// and then asks for Retry.
				this.context.LoadLicenseFile(this.file, null);
				return ValidationResult.Retry;
			}
		}
	}
}
