/*
 * Drives the registration wizard the way a person would. Each test builds a registration limit and
 * a User that is given one callback for each form state it will meet. The limit then validates or
 * shows its form, and user.Check runs inside the using block before the results are asserted.
 * Callbacks click at once with Click, schedule a click with ClickLater when a notice follows, or
 * read that notice with AnswerNotice. Browser and StandInServer replace the desktop's web-address
 * handler and the licence server, so link clicks and online registration can be checked by what
 * they received.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using DeployLX.Licensing.v5;
using LimitEvents;
using Xunit;

namespace DeployLX.Tests
{
	/// <summary>
	/// The jobs of registration, each through the registration limit opening its page in the
	/// wizard, with a test user clicking as a person would.
	/// </summary>
	public class RegistrationTests : WizardTest
	{
		[Fact]
		public void Register_shows_the_limits_fields_refuses_an_empty_required_one_then_registers_locally_and_stores_the_values()
		{
			Form1 registration = Limit<Form1>("<Limit type=\"Registration\"><Required field=\"name\" /><Required field=\"Department\" />"
				+ "<Custom field=\"Department\" displayName=\"Department\" type=\"0\" /><Custom field=\"Notes\" displayName=\"Notes\" type=\"1\" />"
				+ "<Custom field=\"Pin\" displayName=\"PIN\" type=\"2\" /><Custom field=\"News\" displayName=\"Send news\" type=\"3\" />"
				+ "<Custom field=\"More\" displayName=\"More about you\" type=\"4\" />"
				+ "<Custom field=\"Seat\" displayName=\"Seat\" type=\"5\" customType=\"" + typeof(SeatField).AssemblyQualifiedName + "\" /></Limit>");
			LicenseContext session = Session();
			string kinds = null, notice = null;
			using (User user = new User(session,
				form =>
				{
					Control page = form.CurrentPage;
					TextBox notes = Find<TextBox>(page, box => box.Name == "Notes");
					// Records the control type of each named field in a fixed order, then whether
					// Notes is multi-line and Pin masks its input. This ties Custom types 0 to 5
					// to the controls asserted after the run.
					kinds = string.Join(" ", new[] { "name", "organization", "serialNumber", "Department", "Notes", "Pin", "News", "More", "Seat" }.Select(name => Find<Control>(page, control => control.Name == name).GetType().Name))
						+ (notes.Multiline ? " multi-line" : "") + (Find<TextBox>(page, box => box.Name == "Pin").PasswordChar == '●' ? " hidden" : "");
					// Only the name is filled, leaving the required Department empty so the first
					// Register click is refused.
					Find<TextBox>(page, box => box.Name == "name").Text = "Ada Lovelace";
					// The click is scheduled rather than made at once because the refusal brings
					// up a notice, which the next callback reads.
					return ClickLater(form, "UI_Register");
				},
				form => (notice = AnswerNotice()) != null,
				form =>
				{
					Control page = form.CurrentPage;
					// The padded text shows that values are trimmed before being stored:
					// Department is kept as Research.
					Find<TextBox>(page, box => box.Name == "Department").Text = " Research ";
					Find<CheckBox>(page, box => box.Name == "News").Checked = true;
					Find<SeatField>(page, box => true).Text = "12B";
					Button(form, "UI_Register").PerformClick();
					return true;
				}))
			{
				Assert.Equal(ValidationResult.Valid, registration.Validate(session));
				user.Check();
			}
			Assert.Equal("TextBox TextBox LicenseCodeTextBox TextBox TextBox TextBox CheckBox ShadowLabel SeatField multi-line hidden", kinds);
			Assert.Equal("Department must be filled in.", notice);
			LicenseValuesDictionary values = registration.GetLicense().GetValues();
			// Values are looked up in lower case. The checkbox is stored as True and the custom
			// field through SeatField's store method, while organization, left empty, is not
			// stored at all.
			Assert.Equal(new[] { "Ada Lovelace", "Research", "True", "12B", null }, new[] { values["name"], values["department"], values["news"], values["seat"], values["organization"] });
			Assert.Equal(DisplayMode.Valid, registration.GetDisplayMode(session));
		}

		[Fact]
		public void A_serial_the_other_licences_rule_does_not_take_is_refused_with_its_message()
		{
			// The file holds two licences: the first with the registration limit and a mask, the
			// second with a fresh random id and the serial rule the entered serial is checked
			// against.
			string file = "<LicenseFile>" + License("<Limit type=\"Registration\" serialNumberMask=\"CCCCC-CCCCC-CCCCC\" />")
				+ "<License id=\"F-" + Guid.NewGuid().ToString("N") + "\" serialNumberSeed=\"4711\" /></LicenseFile>";
			Form1 registration = (Form1)Licences.Read(file).GetLicenses()[0].GetLimits()[0];
			LicenseContext session = Session();
			string notice = null;
			bool canLeave = true;
			using (User user = new User(session,
				form =>
				{
					// With the other licence demanding a serial, neither the later nor the decline
					// button is offered, as the final canLeave check confirms.
					canLeave = Button(form, "UI_RegisterLater") != null || Button(form, "UI_DontRegister") != null;
					// The serial is typed in lower case; the record later shows it in upper case
					// with its last groups masked.
					Find<LicenseCodeTextBox>(form.CurrentPage, box => true).Text = "abcde-fghjk-mnpqr";
					return ClickLater(form, "UI_Register");
				},
				form => (notice = AnswerNotice()) != null,
				form =>
				{
					Button(form, "UI_Cancel").PerformClick();
					return true;
				}))
			{
				// Cancelling after the refusal makes ShowForm return ActivationChoice.const_2.
				Assert.Equal(ActivationChoice.const_2, registration.ShowForm(session, "DEFAULT"));
				user.Check();
			}
			Assert.False(canLeave);
			Assert.Equal("The serial number is not valid, or the registration did not go through.", notice);
			Assert.StartsWith("[E_InvalidSerialNumber, Normal] The serial number ABCDE-*****-***** is not valid.", session.ValidationRecord.GetSubRecords()[0].ToString());
		}

		[Fact]
		public void Register_later_hides_the_page_until_the_reminder_is_due()
		{
			Form1 registration = Limit<Form1>("<Limit type=\"Registration\" reminderPeriod=\"7\" />");
			LicenseContext session = Session();
			using (User user = new User(session, form => Click(form, "UI_RegisterLater")))
			{
				Assert.Equal(ValidationResult.Valid, registration.Validate(session));
				user.Check();
			}
			// With the shown flag reset, IsFormNeeded depends on the reminder, which is seven days
			// away. The display mode stays ShowForm because the limit is still unregistered.
			registration.SetShown(false);
			Assert.False(registration.IsFormNeeded(session));
			Assert.Equal(DisplayMode.ShowForm, registration.GetDisplayMode(session));
		}

		[Fact]
		public void Try_is_kept_so_the_next_starts_show_the_registration_page_again_only_once_the_reminder_is_due()
		{
			string path = Licences.Save("<LicenseFile>" + License("<Limit type=\"Registration\" reminderPeriod=\"7\" />") + "</LicenseFile>");
			try
			{
				// The first start shows the page and Register later sets the reminder, so the
				// second start shows nothing.
				Assert.True(Start(path));
				Assert.False(Start(path));
				// The saved state is taken from the first file in the licence folder, so that
				// folder is expected to hold only this licence's file.
				string saved = Directory.GetFiles(AppPaths.GetLicenseFolder())[0];
				// Only the nextReminder attribute is rewritten to yesterday, in the library's own
				// date format, so that the next start finds the reminder due.
				File.WriteAllText(saved, Regex.Replace(File.ReadAllText(saved), "nextReminder=\"[^\"]*\"", "nextReminder=\"" + Toolbox.FormatDate(DateTime.Now.AddDays(-1)) + "\""));
				Assert.True(Start(path));
			}
			finally
			{
				File.Delete(path);
			}
		}

		/// <summary>
		/// A start of the host: the host call validates the licence file, and Try answers the
		/// registration page when it shows; true when it did. The run's shown flags end with it.
		/// </summary>
		private static bool Start(string path)
		{
			bool shown = false;
			// A Windows Forms timer ticks only while a message loop runs on this thread, such as
			// the loop of a shown form, so the handler can reach the form while validation waits
			// on it.
			using (System.Windows.Forms.Timer watch = new System.Windows.Forms.Timer { Interval = 50 })
			{
				watch.Tick += (sender, e) =>
				{
					// Only the first open form is looked at; until it exists and is visible, a
					// tick does nothing.
					SuperForm form = Application.OpenForms.Count > 0 ? Application.OpenForms[0] as SuperForm : null;
					if (form == null || !form.Visible) return;
					// The timer is stopped before the click so that the form is answered only
					// once.
					watch.Stop();
					shown = true;
					Click(form, "UI_RegisterLater");
				};
				watch.Start();
				// The last argument true lets validation show forms. The loaded limit's shown flag
				// is reset before the licence is disposed, so the next start decides from saved
				// state alone.
				using (License license = SecureLicenseManager.Validate(typeof(LicensedWidget), null, path, true)) ((Form1)((SecureLicense)license).GetLimits()[0]).SetShown(false);
			}
			return shown;
		}

		[Fact]
		public void Dont_register_marks_the_limit_registered_without_values()
		{
			Form1 registration = Limit<Form1>("<Limit type=\"Registration\" />");
			LicenseContext session = Session();
			using (User user = new User(session, form => Click(form, "UI_DontRegister")))
			{
				Assert.Equal(ValidationResult.Valid, registration.Validate(session));
				user.Check();
			}
			Assert.Equal(DisplayMode.Valid, registration.GetDisplayMode(session));
			// Declining stores no values at all, yet the display mode still becomes Valid.
			Assert.Equal(0, registration.GetLicense().GetValues().Count);
		}

		[Fact]
		public void The_privacy_policy_opens_on_its_page_and_its_link_goes_to_the_desktops_handler()
		{
			Form1 registration = Limit<Form1>("<Limit type=\"Registration\" privacyPolicyAddress=\"https://tessel.example/privacy\" />");
			LicenseContext session = Session();
			string pages = null;
			using (Browser browser = new Browser())
			{
				using (User user = new User(session,
					form =>
					{
						// A Label has no PerformClick, so the click is raised through its OnClick
						// method.
						Raise(Find<Label>(form.CurrentPage, label => label.Name == "_privacyPolicyLink"), "OnClick", EventArgs.Empty);
						return true;
					},
					form =>
					{
						pages = form.CurrentPage.GetType().Name;
						// The policy page's link is found as the ThemeLabel that carries a link
						// address.
						Raise(Find<ThemeLabel>(form.CurrentPage, label => label.GetLinkUrl() != null), "OnClick", EventArgs.Empty);
						// OK leaves the info page, and the next state the user sees is the
						// registration page again.
						return Click(form, "#UI_OK");
					},
					form =>
					{
						pages += " " + form.CurrentPage.GetType().Name;
						return Click(form, "UI_RegisterLater");
					}))
				{
					registration.ShowForm(session, "DEFAULT");
					user.Check();
				}
				// Records the page type at each of the two states: the info page first, then the
				// registration page.
				Assert.Equal("InfoPanel RegistrationPanel", pages);
				Assert.Equal("https://tessel.example/privacy", browser.Opened());
			}
		}

		[Fact]
		public void Buy_now_hands_the_purchase_page_to_the_desktops_handler()
		{
			Form1 registration = Limit<Form1>("<Limit type=\"Registration\" purchaseUrl=\"https://tessel.example/buy\" />");
			LicenseContext session = Session();
			using (Browser browser = new Browser())
			{
				// Buy now does not close the page, so Register later is clicked next to end the
				// form.
				using (User user = new User(session, form => Click(form, "UI_BuyNow"), form => Click(form, "UI_RegisterLater")))
				{
					registration.ShowForm(session, "DEFAULT");
					user.Check();
				}
				Assert.Equal("https://tessel.example/buy", browser.Opened());
			}
		}

		[Fact]
		public void Register_online_shows_the_servers_refusal_and_Back_returns_to_the_registration_page()
		{
			Form1 registration = Limit<Form1>("<Limit type=\"Registration\"><Server address=\"https://register.tessel.example/\" /></Limit>");
			LicenseContext session = Session();
			string refusal = null, notice = null;
			using (StandInServer server = new StandInServer())
			using (User user = new User(session,
				form =>
				{
					Find<TextBox>(form.CurrentPage, box => box.Name == "name").Text = "Ada Lovelace";
					return Click(form, "UI_Register");
				},
				form =>
				{
					RegisterOnlinePanel page = form.CurrentPage as RegisterOnlinePanel;
					// Returns false while the current page is not the online page or it has no
					// visible details box yet.
					TextBox details = page == null ? null : Find<TextBox>(page, box => box.Visible);
					if (details == null) return false;
					// Joins the heading label and the details text so the refusal can be checked
					// for the summary, the error record and the server's own word.
					refusal = Find<ThemeLabel>(page, label => label.Text.StartsWith("The registration")).Text + Environment.NewLine + details.Text;
					return ClickLater(form, "#UI_Back");
				},
				form => (notice = AnswerNotice()) != null,
				form => form.CurrentPage is RegistrationPanel && Click(form, "UI_RegisterLater")))
			{
				// After Back, the refusal notice and then Register later on the registration page,
				// ShowForm returns GoBack.
				Assert.Equal(ActivationChoice.GoBack, registration.ShowForm(session, "DEFAULT"));
				user.Check();
				// The request carried the entered name, percent-encoded, as a form field.
				Assert.Contains("&name=Ada%20Lovelace", server.Received);
			}
			Assert.StartsWith("The registration did not go through.", refusal);
			Assert.Contains("[E_ServerCallFailed, Normal] The licence server did not grant the REGISTER request.", refusal);
			Assert.Contains("refused", refusal);
			Assert.Equal("The serial number is not valid, or the registration did not go through.", notice);
			Assert.Equal(DisplayMode.ShowForm, registration.GetDisplayMode(session));
		}

		[Fact]
		public void Upgrade_asks_for_the_upgrade_serial_and_refuses_one_the_upgrade_rule_does_not_take()
		{
			// The licence holds two limits; Limit<Form1> takes the registration one, and Register
			// leads to the upgrade page, as the recorded pages show.
			Form1 registration = Limit<Form1>("<Limit type=\"Registration\" /><Limit type=\"Upgrade\" serialNumberSeed=\"31\" />");
			LicenseContext session = Session();
			string pages = null, notice = null;
			using (User user = new User(session,
				form => Click(form, "UI_Register"),
				form =>
				{
					// Returns false until the upgrade page is the current one.
					if (!(form.CurrentPage is UpgradePanel)) return false;
					pages = "UpgradePanel";
					Find<LicenseCodeTextBox>(form.CurrentPage, box => true).Text = "23456789ABCDEFGH";
					return ClickLater(form, "#UI_Upgrade");
				},
				form => (notice = AnswerNotice()) != null,
				form => Click(form, "#UI_Cancel"),
				form =>
				{
					pages += " " + form.CurrentPage.GetType().Name;
					return Click(form, "UI_RegisterLater");
				}))
			{
				Assert.Equal(ActivationChoice.GoBack, registration.ShowForm(session, "DEFAULT"));
				user.Check();
			}
			Assert.Equal("UpgradePanel RegistrationPanel", pages);
			Assert.Equal("The upgrade serial number is not valid.", notice);
			// The refused upgrade serial is not stored under upgradeSerialNumber in the values
			// reached through method_20 and method_21.
			Assert.Null(session.method_20().method_21()["upgradeSerialNumber"]);
		}

		/// <summary>
		/// Clicks at once and returns true, so it can serve as a whole callback.
		/// </summary>
		private static bool Click(SuperForm form, string key)
		{
			Button(form, key).PerformClick();
			return true;
		}

	}

	/// <summary>
	/// A vendor's control for a Custom registration field: a seat number.
	/// </summary>
	internal sealed class SeatField : TextBox, ICustomField
	{
		/// <summary>
		/// The three members take the field's name: the first reports whether any text is entered,
		/// the second stores the text under that name, and the third fills the box from the stored
		/// value or with empty text.
		/// </summary>
		public bool imethod_0(string name) { return Text.Length > 0; }

		public void imethod_1(string name, LicenseValuesDictionary values) { values[name] = Text; }

		public void imethod_2(string name, LicenseValuesDictionary values) { Text = values[name] ?? ""; }
	}

	/// <summary>
	/// Stands in the desktop's handler of web addresses (xdg-open, first on PATH) and records what
	/// it is handed, opening nothing.
	/// </summary>
	internal sealed class Browser : IDisposable
	{
		/// <summary>
		/// The PATH in force at construction, put back on dispose.
		/// </summary>
		private readonly string path = Environment.GetEnvironmentVariable("PATH");
		/// <summary>
		/// A unique temporary folder per instance, holding the script and the file it writes.
		/// </summary>
		private readonly string folder = Path.Combine(Path.GetTempPath(), "dlx-browser-" + Guid.NewGuid().ToString("N"));

		public Browser()
		{
			Directory.CreateDirectory(this.folder);
			// A shell script named xdg-open that writes its first argument, with no newline, to
			// the file opened in the same folder.
			File.WriteAllText(Path.Combine(this.folder, "xdg-open"), "#!/bin/sh\nprintf '%s' \"$1\" > \"" + Path.Combine(this.folder, "opened") + "\"\n");
			// The script must be executable to be run from PATH, and waiting makes sure of this
			// before any click.
			Process.Start("chmod", "+x " + Path.Combine(this.folder, "xdg-open")).WaitForExit();
			// Prepending the folder puts this script ahead of any real handler for this process
			// and the processes it starts.
			Environment.SetEnvironmentVariable("PATH", this.folder + Path.PathSeparator + this.path);
		}

		/// <summary>
		/// The address handed over, waiting a few seconds for it.
		/// </summary>
		public string Opened()
		{
			string opened = Path.Combine(this.folder, "opened");
			// Polls up to 50 times at 100 ms, about five seconds, because the handler runs in
			// another process; gives null if nothing was written.
			for (int i = 0; i < 50 && !File.Exists(opened); i++) Thread.Sleep(100);
			return File.Exists(opened) ? File.ReadAllText(opened) : null;
		}

		public void Dispose()
		{
			// PATH is restored before the folder and its files are deleted.
			Environment.SetEnvironmentVariable("PATH", this.path);
			Directory.Delete(this.folder, true);
		}
	}
}
