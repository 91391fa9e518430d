/*
 * Drives the activation limit through its wizard pages and through the direct calls behind them.
 * Each test builds an ActivationLimit with Activation(), opens a session, and hands User one step
 * per page. A step gets the form, acts on it, and returns false while its page is not ready yet.
 * Validate or ShowForm then runs the wizard, and user.Check() is called inside the using block
 * before the captured texts are asserted. Tests that call out online run inside a StandInServer
 * block, and the server's refusal text and the page reached afterwards are asserted.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using DeployLX.Licensing.v5;
using LicenseAttributes;
using LimitEvents;
using Xunit;

namespace DeployLX.Tests
{
	/// <summary>
	/// Activation and extension against the licence-server stand-in, which refuses every request:
	/// the calls, the pages as a user meets them, and the rules they rest on. No activation code is
	/// ever right: the vendor's key below is the example's, whose private half nobody has.
	/// </summary>
	public class ActivationTests : WizardTest
	{
		/// <summary>
		/// Written into each limit's activationKey attribute by Activation(), and by the theory on
		/// activation codes when withKey is true.
		/// </summary>
		private const string Key = "DF1A8A12AF5B820703062DE05F59ABD609B38630966EBDE2A0106E063FF5CA4ECCC3B128B8CAD8AAC4B8D46947CFB98BA00724ED12F5054D41EB76CFA89A180D";
		/// <summary>
		/// With this attribute on the activation limit, the page offers online activation, as the
		/// page-offer theory shows.
		/// </summary>
		private const string Servers = "servers=\"https://licensing.invalid/\"";
		/// <summary>
		/// A 14-day grace period; because it carries servers, the Extend button is offered, while a
		/// Period without servers gives only manual and remind-later.
		/// </summary>
		private const string Grace = "<Limit type=\"Period\" days=\"14\" " + Servers + " />";

		/// <summary>
		/// Puts attributes into the opening tag and children inside the element, so one call yields
		/// a keyed activation limit with its nested grace period.
		/// </summary>
		private static ActivationLimit Activation(string attributes, string children)
		{
			return Limit<ActivationLimit>("<Limit type=\"Activation\" activationKey=\"" + Key + "\" " + attributes + ">" + children + "</Limit>");
		}

		/// <summary>
		/// Looks a control up by its designer name anywhere under root, so panels and buttons are
		/// found without knowing the page's layout.
		/// </summary>
		private static Control Named(Control root, string name)
		{
			return Find<Control>(root, control => control.Name == name);
		}

		[Fact]
		public void The_activation_page_shows_the_grace_periods_countdown_and_remind_later_waits_out_its_delay_then_postpones()
		{
			// A remind-later delay of 1 makes the Later button start disabled and become enabled
			// only after that delay.
			ActivationLimit activation = Activation(Servers + " remindLaterDelay=\"1\"", Grace);
			// Moves the grace period's start back 4 days, so 14 - 4 = 10 days remain, as the
			// status text asserts.
			Start(activation.method_9()[0], 4);
			LicenseContext session = Session();
			string status = null;
			ProgressBar bar = null;
			bool waited = false;
			// The first step reads the page as it first appears; the second keeps returning false
			// until Later is enabled, then clicks it.
			using (User user = new User(session,
				form =>
				{
					status = Find<Label>(Named(form, "_statusPanel"), label => true).Text;
					bar = Find<ProgressBar>(Named(form, "_statusPanel"), progress => true);
					waited = !Button(form, "#UI_ActivateLater").Enabled;
					return true;
				},
				form =>
				{
					Button later = Button(form, "#UI_ActivateLater");
					if (!later.Enabled) return false;
					later.PerformClick();
					return true;
				}))
			{
				// Postponing with Later still counts as Valid while the grace period lasts.
				Assert.Equal(ValidationResult.Valid, activation.Validate(session));
				user.Check();
			}
			Assert.Equal("10 of 14 days left", status);
			Assert.Equal(14, bar.Maximum);
			// The bar's value is the 4 days used, out of a maximum of 14.
			Assert.Equal(4, bar.Value);
			Assert.True(waited);
		}

		[Theory]
		[InlineData(Servers, Grace, "online manual extend later")]
		[InlineData("", "<Limit type=\"Period\" days=\"14\" />", "manual later")]
		[InlineData(Servers + " allowManualActivation=\"false\"", Grace, "online extend later")]
		[InlineData(Servers + " hideManualActivation=\"true\" hideExtendButton=\"true\"", Grace, "online later")]
		[InlineData(Servers, "", "online manual")]
		public void The_page_offers_online_manual_extend_and_remind_later_by_the_limits_servers_options_and_grace_period(string attributes, string children, string offered)
		{
			ActivationLimit activation = Activation(attributes, children);
			LicenseContext session = Session();
			List<string> shown = new List<string>();
			using (User user = new User(session, form =>
			{
				// Each entry pairs a control name with the word recorded when that control is
				// visible; this order fixes the order of the expected string.
				foreach (string choice in new[] { "_activateOnline online", "_activateManually manual", "_extend extend", "#UI_ActivateLater later" })
				{
					if (Named(form, choice.Split(' ')[0]).Visible) shown.Add(choice.Split(' ')[1]);
				}
				// Cancelling leaves the limit unactivated, so Validate gives Invalid and records
				// E_NotActivated.
				Button(form, "#UI_Cancel").PerformClick();
				return true;
			}))
			{
				Assert.Equal(ValidationResult.Invalid, activation.Validate(session));
				user.Check();
			}
			Assert.Equal(offered, string.Join(" ", shown));
			Assert.StartsWith("[E_NotActivated, Normal]", session.ValidationRecord.GetSubRecords()[0].ToString());
		}

		[Theory]
		[InlineData(true)]
		[InlineData(false)]
		public void Activation_info_sums_up_what_is_required_and_tells_of_deactivation_where_it_is_allowed_then_OK_returns(bool canDeactivate)
		{
			ActivationLimit activation = Activation("canDeactivate=\"" + (canDeactivate ? "true" : "false") + "\"", Grace);
			LicenseContext session = Session();
			List<string> lines = new List<string>();
			string back = null;
			using (User user = new User(session,
				form =>
				{
					// The more-about link is triggered by raising its OnClick.
					Raise(Named(form, "_moreAboutActivationLink"), "OnClick", EventArgs.Empty);
					return true;
				},
				form =>
				{
					// Collects every visible, non-empty label beside _summaryNotice, so the
					// assertions below do not depend on the labels' order.
					foreach (Control label in ((Control)Named(form.CurrentPage, "_summaryNotice")).Parent.Controls) if (label.Visible && label.Text.Length > 0) lines.Add(label.Text);
					Button(form, "UI_OK").PerformClick();
					return true;
				},
				form =>
				{
					back = form.CurrentPage.GetType().Name;
					Button(form, "#UI_Cancel").PerformClick();
					return true;
				}))
			{
				// Cancel on the page reached after OK makes ShowForm give Failure.
				Assert.Equal(ActivationChoice.Failure, activation.ShowForm(session, "DEFAULT"));
				user.Check();
			}
			Assert.Contains("Activation ties your licence of Widget Kit to this machine, so it cannot be used on more machines than it allows.", lines);
			Assert.Contains("Widget Kit must be activated before its grace period runs out (14 of 14 days left).", lines);
			Assert.Contains("The machine code is made from what identifies this machine.", lines);
			// The deactivation line appears exactly when canDeactivate is true.
			Assert.Equal(canDeactivate, lines.Contains("To move the licence to another machine, deactivate it here first."));
			Assert.Equal("ActivationPanel", back);
		}

		[Fact]
		public void Activate_online_runs_to_the_servers_refusal_whose_details_name_its_reason_and_Retry_and_Go_back_work()
		{
			ActivationLimit activation = Activation(Servers, Grace);
			LicenseContext session = Session();
			string notice = null, details = null, page = null;
			bool runningAgain = false;
			using (new StandInServer())
			using (User user = new User(session,
				form =>
				{
					Button(form, "_activateOnline").PerformClick();
					return true;
				},
				form =>
				{
					// The refusal arrives after the online page first shows, so this step returns
					// false until the error panel is visible.
					if (!Named(form, "_errorPanel").Visible) return false;
					notice = Named(form, "_errorNotice").Text;
					Button(form, "_details").PerformClick();
					return true;
				},
				form =>
				{
					// The details page's first TextBox holds the full refusal text.
					details = Find<TextBox>(form.CurrentPage, box => true).Text;
					Button(form, "#UI_Back").PerformClick();
					return true;
				},
				form =>
				{
					Button(form, "UI_Retry").PerformClick();
					// Straight after Retry the error panel is hidden, which shows the call is
					// running again.
					runningAgain = !Named(form, "_errorPanel").Visible;
					return true;
				},
				form =>
				{
					if (!Named(form, "_errorPanel").Visible) return false;
					Button(form, "UI_GoBack").PerformClick();
					return true;
				},
				form =>
				{
					page = form.CurrentPage.GetType().Name;
					Button(form, "#UI_Cancel").PerformClick();
					return true;
				}))
			{
				Assert.Equal(ActivationChoice.Failure, activation.ShowForm(session, "DEFAULT"));
				user.Check();
			}
			// The refusal names the licence's own key.
			string reason = "ACTIVATE for licence " + activation.GetLicense().LicenseKey + " is refused: this licence server grants nothing.";
			Assert.Equal("The licence could not be activated online.", notice);
			Assert.Contains("The licence server refused the request: " + reason, details);
			Assert.True(runningAgain);
			Assert.Equal("ActivationPanel", page);
			// Two sub-records are expected after the first attempt and its Retry.
			Assert.Equal(2, session.ValidationRecord.GetSubRecords().Count);
		}

		[Fact]
		public void Activate_manually_shows_the_machine_code_to_copy_and_refuses_a_mistyped_activation_code()
		{
			// Two profiles are listed; the text copied to the clipboard names the first one, as
			// the clipboard assertion shows.
			ActivationLimit activation = Activation("profiles=\"1 (Laptop),2 (Desktop)\"", Grace);
			LicenseContext session = Session();
			string machineCode = null, serial = null, copiedNotice = null, copied = null, refusal = null;
			using (User user = new User(session,
				form =>
				{
					Button(form, "_activateManually").PerformClick();
					return true;
				},
				form =>
				{
					machineCode = Named(form, "_machineCode").Text;
					serial = Named(form, "_serialNumber").Text;
					// Copying shows a notice that the next step answers with AnswerNotice, so the
					// click goes through ClickLater rather than PerformClick.
					ClickLater(form, "_copyToClipboard");
					return true;
				},
				form =>
				{
					copiedNotice = AnswerNotice();
					if (copiedNotice == null) return false;
					copied = Clipboard.GetText();
					// Joining 20 nulls gives 19 dashes, each replaced by "AAAAA-", and the tail
					// adds two more groups: 21 groups of five letters that do not match this
					// machine.
					Named(form, "_activationCode").Text = string.Join("-", new string[20]).Replace("-", "AAAAA-") + "AAAAA-BADCE";
					ClickLater(form, "UI_Activate");
					return true;
				},
				form =>
				{
					refusal = AnswerNotice();
					return refusal != null;
				},
				form =>
				{
					Button(form, "UI_GoBack").PerformClick();
					return true;
				},
				form =>
				{
					Button(form, "#UI_Cancel").PerformClick();
					return true;
				}))
			{
				Assert.Equal(ActivationChoice.Failure, activation.ShowForm(session, "DEFAULT"));
				user.Check();
			}
			// The shown machine code is the one computed for the first profile.
			Assert.Equal(activation.method_37()[0].method_22().method_1(), machineCode);
			Assert.Equal(activation.GetLicense().LicenseKey, serial);
			Assert.Equal("The details are on the clipboard.", copiedNotice);
			// Lines are separated by a bare newline, not the platform's line ending.
			Assert.Equal("Serial number: " + serial + "\nMachine code: " + machineCode + "\nProfile: 1 (Laptop)", copied);
			Assert.StartsWith("That activation code is not right for this machine.", refusal);
			Assert.Null(session.method_87(activation.method_37()[0], machineCode));
		}

		[Fact]
		public void Extend_online_runs_to_the_servers_refusal_and_Retry_and_Back_work()
		{
			// The parent has no servers; Extend is reached through the grace period's servers.
			ActivationLimit activation = Activation("", Grace);
			LicenseContext session = Session();
			string notice = null, page = null;
			int tries = 0;
			using (new StandInServer())
			using (User user = new User(session,
				form =>
				{
					// The extend page is opened with F6 on the form, not with a button.
					Raise(form, "OnKeyDown", new KeyEventArgs(Keys.F6));
					return true;
				},
				form =>
				{
					// Worked through: the first refusal sets tries to 1, clicks Retry and returns
					// false, so this step runs again; the second refusal sets tries to 2, clicks
					// Go back and returns true.
					if (!(form.CurrentPage is ExtendOnlinePanel) || !Named(form, "_errorPanel").Visible) return false;
					notice = Named(form, "_errorNotice").Text;
					if (++tries == 1) Button(form, "UI_Retry").PerformClick();
					else Button(form, "UI_GoBack").PerformClick();
					return tries == 2;
				},
				form =>
				{
					page = form.CurrentPage.GetType().Name;
					Button(form, "#UI_Cancel").PerformClick();
					return true;
				}))
			{
				Assert.Equal(ActivationChoice.Failure, activation.ShowForm(session, "DEFAULT"));
				user.Check();
			}
			Assert.Equal("The licence could not be extended online.", notice);
			Assert.Equal("ActivationPanel", page);
			// Server-call failures are read from LastRegisterRecord.
			Assert.StartsWith("[E_ServerCallFailed, Normal] The licence server did not grant the EXTEND request.", session.LastRegisterRecord.ToString());
		}

		[Fact]
		public void The_machine_code_is_the_same_at_every_call_and_for_every_reading_of_the_licence_and_differs_by_profile()
		{
			// Two separate readings of the same licence text must give the same machine code.
			string license = License("<Limit type=\"Activation\" profiles=\"1,2\" />");
			ActivationLimit first = (ActivationLimit)Licences.ReadLicense(license).GetLicenses()[0].GetLimits()[0];
			ActivationLimit again = (ActivationLimit)Licences.ReadLicense(license).GetLicenses()[0].GetLimits()[0];
			string code = first.method_37()[0].method_22().method_1();

			string character = "[" + SerialInfo.Characters + "]";
			// Four groups of six characters from SerialInfo.Characters, joined by dashes.
			Assert.Matches("^" + character + "{6}(-" + character + "{6}){3}$", code);
			Assert.Equal(code, first.method_37()[0].method_22().method_1());
			// The other reading is reached through method_66 rather than method_37 and still
			// yields the same code.
			Assert.Equal(code, again.method_66()[0].method_22().method_1());
			// The second profile gets a different code.
			Assert.NotEqual(code, first.method_37()[1].method_22().method_1());
		}

		[Theory]
		[InlineData("AAAAA-AAAAA-BADCE", true)]
		[InlineData("ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ", true)]
		[InlineData("AAAAA-0AAAA", true)]
		[InlineData("AAAAA-AAAAA-BADCE", false)]
		public void No_activation_code_but_the_vendors_signature_for_this_machine_activates_and_the_check_stays_in_force(string code, bool withKey)
		{
			ActivationLimit activation = Limit<ActivationLimit>("<Limit type=\"Activation\"" + (withKey ? " activationKey=\"" + Key + "\"" : "") + " />");
			LicenseContext session = Licences.Context();

			// Neither a short code, a long one, one with a digit, nor any code when no key is set
			// activates, and Validate still refuses afterwards.
			Assert.False(activation.method_55(session, code, activation.method_37()[0]));
			Assert.Equal(ValidationResult.Invalid, activation.Validate(session));
			Assert.StartsWith("[E_ActivationRequired, Normal]", session.ValidationRecord.GetSubRecords()[0].ToString());
		}

		[Theory]
		[InlineData(13, true)]
		[InlineData(14, false)]
		public void Without_a_form_an_unactivated_licence_passes_while_its_grace_period_lasts(int daysAgo, bool valid)
		{
			ActivationLimit activation = Activation("", Grace);
			// Against a 14-day grace period, 13 days used still passes and 14 is refused.
			Start(activation.method_9()[0], daysAgo);
			LicenseContext session = Licences.Context();

			// method_56 agrees with Validate in both cases.
			Assert.Equal(valid, activation.method_56(session));
			Assert.Equal(valid ? ValidationResult.Valid : ValidationResult.Invalid, activation.Validate(session));
		}

		[Fact]
		public void Without_the_setting_or_with_nothing_listening_no_server_answers_and_the_call_could_not_connect()
		{
			LicenseContext session = Session();
			string url;
			// The server is disposed before it is used, so its URL points at a place where nothing
			// listens.
			using (StandInServer server = new StandInServer()) url = server.Url;
			// Even with a URL given, the call reports that no server is set while
			// DEPLOYLX_LICENSE_SERVER is unset.
			ServerResult unset = session.CallServer("ACTIVATE", "https://licensing.invalid/", null, null, null, false);
			Environment.SetEnvironmentVariable("DEPLOYLX_LICENSE_SERVER", url);
			ServerResult closed;
			try
			{
				closed = session.CallServer("ACTIVATE", null, null, null, null, false);
			}
			finally
			{
				// Cleared in finally so the setting does not reach later tests, even when the call
				// throws.
				Environment.SetEnvironmentVariable("DEPLOYLX_LICENSE_SERVER", null);
			}

			Assert.True(unset.CouldNotConnect());
			Assert.Equal("No licence server is set: the setting DEPLOYLX_LICENSE_SERVER names none.", unset.GetException().Message);
			Assert.True(closed.CouldNotConnect());
			// The message puts "activate" straight after the URL.
			Assert.Equal("The licence server at " + url + "activate could not be reached.", closed.GetException().Message);
			Assert.StartsWith("[E_CouldNotReachServer, Normal]", session.LastRegisterRecord.ToString());
			// Server-call failures go to LastRegisterRecord and leave ValidationRecord empty.
			Assert.Empty(session.ValidationRecord.GetSubRecords());
		}
	}
}
