/*
 * Exercises the registration rules without showing a window. The Full fixture carries every
 * registration attribute and child. The tests write it back in two formats and list its custom and
 * required fields. Others check that a mandatory registration can't be deferred or declined, and
 * that serial numbers are checked against a numeric seed. They also check that a licence or
 * upgrade with a serial rule stays invalid until a passing serial is applied. The last checks that
 * stored values are written only in Normal format and fill placeholders in web addresses.
 */
using System;
using System.ComponentModel;
using System.Linq;
using DeployLX.Licensing.v5;
using Xunit;

namespace DeployLX.Tests
{
	/// <summary>
	/// The rules registration rests on: the registration limit's XML and fields, the mandatory
	/// case, the serial rules of licences and upgrades, the serial box's mask, and the values kept
	/// with a licence. No form is shown.
	/// </summary>
	public class RegistrationRuleTests : WizardTest
	{
		/// <summary>
		/// Shared by several tests, so its validation record keeps growing across them; a test
		/// reading it must take the newest sub-record rather than the first.
		/// </summary>
		private static readonly LicenseContext NoForms = Licences.Context();

		/// <summary>
		/// The attribute and child order here is the order the writer must produce, because the
		/// first test compares written text with this string character for character.
		/// </summary>
		private const string Full = "<Limit type=\"Registration\" isRegistered=\"true\" isMandatory=\"true\" showActivationOption=\"true\" canSkipServer=\"true\""
			+ " serverRetries=\"2\" autoShowForm=\"false\" reminderPeriod=\"14\" nextReminder=\"2027-01-05T00:00:00\" serialNumberMask=\"CCCCC-CCCCC\""
			+ " purchaseUrl=\"https://tessel.example/buy\" followUpUrl=\"https://tessel.example/thanks\" privacyPolicyAddress=\"https://tessel.example/privacy\" logoResource=\"logo.png\">"
			+ "<Required field=\"name\" /><Required field=\"Seat\" />"
			+ "<Custom field=\"Seat\" displayName=\"Seat\" type=\"5\" customType=\"Tessel.SeatBox\" /><Custom field=\"News\" type=\"3\" />"
			+ "<Server address=\"https://one.tessel.example/\" /><Server address=\"https://two.tessel.example/\" /></Limit>";

		[Fact]
		public void The_registration_limit_writes_back_what_it_read_and_its_state_only_in_Normal_format()
		{
			Form1 registration = (Form1)Licences.FirstLimit(Full);

			Assert.Equal(Full, Licences.Write(writer => registration.WriteXml(writer, LicenseFormat.Normal)));
			// Default format drops only isRegistered and nextReminder; isMandatory, reminderPeriod
			// and every other setting are still written.
			Assert.Equal(Full.Replace(" isRegistered=\"true\"", "").Replace(" nextReminder=\"2027-01-05T00:00:00\"", ""), Licences.Write(writer => registration.WriteXml(writer, LicenseFormat.Default)));
		}

		[Theory]
		[InlineData("<Custom displayName=\"Seat\" type=\"0\" />")]
		[InlineData("<Custom field=\"Seat\" />")]
		[InlineData("<Server />")]
		public void A_custom_field_without_its_name_or_kind_or_a_server_without_its_address_fails_the_licence(string child)
		{
			// Each child lacks one needed attribute: field on the first Custom, type on the
			// second, address on the Server. The error id is E_InvalidLimit.
			SecureLicenseException refusal = Assert.Throws<SecureLicenseException>(() => Licences.FirstLimit("<Limit type=\"Registration\">" + child + "</Limit>"));
			Assert.Equal("E_InvalidLimit", refusal.ErrorId);
		}

		[Fact]
		public void Fields_keep_their_kind_and_required_names_match_whatever_their_case()
		{
			Form1 registration = (Form1)Licences.FirstLimit(Full);

			// Type 5 lists as Custom with its customType, and type 3 as Checkbox with an empty
			// custom type, which leaves the trailing space in the expected string.
			Assert.Equal("Seat Custom Tessel.SeatBox, News Checkbox ", string.Join(", ", registration.GetCustomFields().Select(field => field.GetName() + " " + field.GetFieldType() + " " + field.GetCustomType())));
			// Required names are kept as written (name, Seat) but matched ignoring case; News is a
			// custom field, not a required one.
			Assert.True(registration.GetRequiredFields().ContainsIgnoreCase("Name"));
			Assert.True(registration.GetRequiredFields().ContainsIgnoreCase("SEAT"));
			Assert.False(registration.GetRequiredFields().ContainsIgnoreCase("News"));
		}

		[Fact]
		public void A_mandatory_registration_can_be_neither_put_off_nor_declined_and_refuses_until_registered()
		{
			Form1 registration = Limit<Form1>("<Limit type=\"Registration\" isMandatory=\"true\" reminderPeriod=\"7\" />");

			// Both calls return false for a mandatory limit even though it has a reminder period,
			// and validation stays Invalid while it is unregistered.
			Assert.False(registration.ScheduleReminder(NoForms));
			Assert.False(registration.MarkRegistered(NoForms));
			Assert.Equal(ValidationResult.Invalid, registration.Validate(NoForms));
			// Because NoForms is shared, the last sub-record is taken as the one this validation
			// added.
			Assert.StartsWith("[E_NotRegistered, Normal] The product has not been registered.", NoForms.ValidationRecord.GetSubRecords()[NoForms.ValidationRecord.GetSubRecords().Count - 1].ToString());
		}

		[Theory]
		[InlineData(null)]
		[InlineData("ABCDE-FGHJK")]
		[InlineData("ABCDE-FGHJK-MNPQR-STVWX")]
		[InlineData("ABCDI-FGHJK-MNPQR-STVWX")]
		public void A_serial_that_is_too_short_has_a_character_outside_the_code_or_a_wrong_check_fails_the_rule(string serial)
		{
			int number;
			byte[] data;
			// On every failing case the out values come back as zero and null.
			Assert.False(NoForms.CheckSerialNumber(serial, 4711, out number, out data));
			Assert.Equal(0, number);
			Assert.Null(data);
		}

		[Theory]
		[InlineData("", "E_NoSerialNumber, Normal] The licence needs a serial number.")]
		[InlineData("<Values><Value name=\"serialNumber\">ABCDE-FGHJK-MNPQR-STVWX</Value></Values>", "E_InvalidSerialNumber, Normal] The serial number ABCDE-*****-*****-***** is not valid.")]
		public void A_licence_with_a_serial_rule_is_refused_without_a_serial_that_passes_it(string values, string refusal)
		{
			LicenseContext context = Licences.Context();
			// The first case has no Values element, so there is no serial to check; the second
			// stores a serial that fails the seed's rule.
			LicenseFile file = Licences.Read("<LicenseFile><License id=\"S-1\" serialNumberSeed=\"4711\">" + values + "</License></LicenseFile>");

			Assert.Equal(ValidationResult.Invalid, context.ValidateLicenseFile(file));
			// Applying the same serial by hand also fails, and the test expects exactly two
			// sub-records after it.
			Assert.False(file.GetLicenses()[0].ApplySerialNumber(context, "ABCDE-FGHJK-MNPQR-STVWX"));
			// Only the text before the first parenthesis is compared, which drops the trailing
			// licence name. The refused serial is shown with every group but the first masked.
			Assert.EndsWith(refusal, context.ValidationRecord.GetSubRecords()[0].ToString().Split('(')[0].Trim());
			Assert.Equal(2, context.ValidationRecord.GetSubRecords().Count);
		}

		[Fact]
		public void An_upgrade_licence_refuses_until_an_upgrade_serial_passes_its_rule()
		{
			UpgradeLimit upgrade = (UpgradeLimit)Licences.FirstLimit("<Limit type=\"Upgrade\" serialNumberSeed=\"31\" />");
			LicenseContext context = Licences.Context();

			Assert.Equal(ValidationResult.Invalid, upgrade.Validate(context));
			Assert.False(upgrade.ApplyUpgradeSerial(context, "23456789ABCDEFGH"));
			// method_37 gives null here, after no upgrade serial has passed.
			Assert.Null(upgrade.method_37(context));
			// Both records name the limit as Upgrade. The rejected upgrade serial keeps only its
			// first five characters unmasked.
			Assert.Equal(new[] { "[E_UpgradeSerialRequired, Normal] The upgrade licence needs the serial number of the product it upgrades. (Upgrade)", "[E_InvalidUpgradeSerialNumber, Normal] The upgrade serial number 23456*********** is not valid. (Upgrade)" },
				new[] { context.ValidationRecord.GetSubRecords()[0].ToString(), context.ValidationRecord.GetSubRecords()[1].ToString() });
		}

		[Fact]
		public void Registered_values_are_kept_with_the_licence_in_Normal_format_and_fill_web_addresses()
		{
			LicenseFile file = Licences.Read("<LicenseFile><License id=\"V-1\"><Values><Value name=\"name\">Ada Lovelace</Value><Value name=\"seat\">12B</Value></Values></License></LicenseFile>");
			SecureLicense license = file.GetLicenses()[0];

			// Normal format writes each value as a CDATA section; Default leaves out the Values
			// element, so the License element is written empty.
			Assert.Equal("<LicenseFile><License id=\"V-1\"><Values><Value name=\"name\"><![CDATA[Ada Lovelace]]></Value><Value name=\"seat\"><![CDATA[12B]]></Value></Values></License></LicenseFile>", Licences.Write(file, LicenseFormat.Normal));
			Assert.Equal("<LicenseFile><License id=\"V-1\" /></LicenseFile>", Licences.Write(file, LicenseFormat.Default));
			// Placeholders match value names ignoring case ({Name} finds name), {Product} takes
			// the product name, values are percent-encoded, and {Unknown} is left as written.
			Assert.Equal("https://tessel.example/thanks?who=Ada%20Lovelace&product=Widget%20Kit&seat=12B&x={Unknown}", Toolbox.ExpandVariables("https://tessel.example/thanks?who={Name}&product={Product}&seat={seat}&x={Unknown}", LicenseContext.CreateVariableSource(license, NoForms)).OriginalString);
		}
	}
}
