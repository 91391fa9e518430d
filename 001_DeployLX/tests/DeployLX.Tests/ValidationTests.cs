/*
 * Checks how refusals reach a host and how a licence file is walked. A refused, missing or
 * unreadable file comes out as a licence exception. Its message gathers support details, readable
 * reasons and records with error ids. Other tests check that a licence for another component is
 * passed over, and that records name a licence by its id and a limit by its name. They also check
 * that each licence stops at its first refusing limit. Probe logs its hooks to show that every
 * limit's hook chain runs before any limit's once-per-validation check.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using DeployLX.Licensing.v5;
using LicenseAttributes;
using Xunit;

namespace DeployLX.Tests
{
	public class ValidationTests
	{
		[Fact]
		public void A_refused_licence_reaches_the_host_as_NoLicenseException_with_the_support_details_and_the_records()
		{
			string path = Licences.Save("<LicenseFile><License id=\"L-7\"><Limit type=\"Version\" minimum=\"2.0\" maximum=\"3.0\" /></License></LicenseFile>");
			try
			{
				// ThrowsAny accepts derived types, so the exact type NoLicenseException is
				// asserted separately.
				LicenseException refusal = Assert.ThrowsAny<LicenseException>(() => SecureLicenseManager.Validate(typeof(LicensedWidget), null, path, false));

				Assert.IsType<NoLicenseException>(refusal);
				Assert.Equal(typeof(LicensedWidget), refusal.LicensedType);
				// The message opens with the product's support contacts, then lists each reason
				// after a dash, the records with their ids, and diagnostics.
				Assert.StartsWith("No valid licence was found for Widget Kit of Tessel Works (website https://tessel.example/support, e-mail help@tessel.example, phone +44 20 7946 0000)", refusal.Message);
				Assert.Contains(" - The licence is for versions 2.0 to 3.0 only.", refusal.Message);
				Assert.Contains("[E_VersionMismatchRange, Normal]", refusal.Message);
				Assert.Contains("DIAGNOSTICS: ", refusal.Message);
			}
			finally
			{
				File.Delete(path);
			}
		}

		[Fact]
		public void A_missing_licence_file_is_refused_as_no_licence_found()
		{
			// A path that was never created is refused with the no-licences record.
			LicenseException refusal = Assert.ThrowsAny<LicenseException>(() => SecureLicenseManager.Validate(typeof(LicensedWidget), null, Path.Combine(Path.GetTempPath(), "dlx-none.lic"), false));

			Assert.Contains("[E_NoLicensesFound, Normal] No licence was found.", refusal.Message);
		}

		[Fact]
		public void An_unreadable_licence_file_is_refused_as_no_licence_found_with_its_reason()
		{
			// The Version limit has neither bound, so the file cannot be read; the refusal keeps
			// both read messages and adds the no-licence record.
			string refusal = Licences.HostCall("<LicenseFile><License id=\"L-8\"><Limit type=\"Version\" /></License></LicenseFile>");

			Assert.Contains(" is not a licence file.", refusal);
			Assert.Contains("A limit of licence L-8 could not be read.", refusal);
			Assert.Contains("[E_NoLicensesFound, Normal] No licence was found.", refusal);
		}

		[Fact]
		public void A_licence_for_another_type_is_passed_over_for_the_one_for_this_type()
		{
			// The expected result is the granted licence's id: L-other is passed over because its
			// componentId names another type.
			Assert.Equal("L-this", Licences.HostCall("<LicenseFile><License id=\"L-other\" componentId=\"Tessel.Gadget\" /><License id=\"L-this\" componentId=\"" + typeof(LicensedWidget).FullName + "\" /></LicenseFile>"));
		}

		[Fact]
		public void A_refusal_names_a_limit_by_its_name_and_a_licence_by_its_id()
		{
			string refusal = Licences.HostCall("<LicenseFile><License id=\"S-1\" serialNumberSeed=\"4711\" /><License id=\"R-1\"><Limit type=\"Registration\" isMandatory=\"true\" /></License></LicenseFile>");

			// A licence-level refusal is tagged with the licence's id, and a limit's refusal with
			// the limit's name.
			Assert.Contains("[E_NoSerialNumber, Normal] The licence needs a serial number. (S-1)", refusal);
			Assert.Contains("[E_NotRegistered, Normal] The product has not been registered. (Registration)", refusal);
		}

		[Fact]
		public void Licences_are_tried_in_order_and_each_stops_at_its_first_refusing_limit()
		{
			// Licence A refuses at Designtime before its version range is checked; licence B
			// refuses on its single-version range before reaching Designtime, so the test expects
			// exactly two records.
			LicenseFile file = Licences.ReadLicense(
				"<License id=\"A\"><Limit type=\"Designtime\" /><Limit type=\"Version\" minimum=\"2.0\" maximum=\"3.0\" /></License>" +
				"<License id=\"B\"><Limit type=\"Version\" minimum=\"2.0\" maximum=\"2.0\" /><Limit type=\"Designtime\" /></License>");
			LicenseContext context = Licences.Context();

			Assert.Equal(ValidationResult.Invalid, context.ValidateLicenseFile(file));

			ValidationRecordCollection records = context.ValidationRecord.GetSubRecords();
			Assert.Equal(2, records.Count);
			// The Designtime refusal carries Low severity, while the version refusal carries
			// Normal.
			Assert.StartsWith("[E_DesigntimeOnly, Low]", records[0].ToString());
			Assert.StartsWith("[E_VersionMismatch, Normal] The licence is for version 2.0 only.", records[1].ToString());
		}

		[Fact]
		public void Every_limit_runs_its_hook_chain_before_any_runs_the_once_per_validation_pass()
		{
			List<string> log = new List<string>();
			SecureLicense license = new SecureLicense();
			// A passes its once check, B refuses in it.
			license.GetLimits().Add(new Probe("A", log, false));
			license.GetLimits().Add(new Probe("B", log, true));
			LicenseContext context = Licences.Context();

			Assert.Equal(ValidationResult.Invalid, license.Validate(context));

			// Evaluate and Version run for A and then B before either Once hook; A's Once still
			// runs before B refuses.
			Assert.Equal(new[] { "A.Evaluate", "A.Version", "B.Evaluate", "B.Version", "A.Once", "B.Once" }, log);
			// The reported text serves as both error id and message, and the refusing limit is
			// shown as Probe.
			Assert.Equal("[Probe refused, Normal] Probe refused (Probe)", context.ValidationRecord.GetSubRecords()[0].ToString());
		}

		/// <summary>
		/// Overrides two hooks of the chain, each handing on with base, and refuses in the once pass
		/// when told to.
		/// </summary>
		private sealed class Probe : Limit
		{
			private readonly string name;
			private readonly List<string> log;
			private readonly bool refuseOnce;

			public Probe(string name, List<string> log, bool refuseOnce)
			{
				this.name = name;
				this.log = log;
				this.refuseOnce = refuseOnce;
			}

			public override ValidationResult EvaluateLicense(LicenseContext context)
			{
				this.log.Add(this.name + ".Evaluate");
				// Each override logs and then hands on to base, so the default chain goes on
				// unchanged.
				return base.EvaluateLicense(context);
			}

			public override ValidationResult ValidateVersion(LicenseContext context)
			{
				this.log.Add(this.name + ".Version");
				return base.ValidateVersion(context);
			}

			public override ValidationResult ValidateOnce(LicenseContext context)
			{
				this.log.Add(this.name + ".Once");
				// Only the probe built with refuseOnce reports; the other returns whatever base
				// gives.
				return this.refuseOnce ? context.Report("Probe refused", this) : base.ValidateOnce(context);
			}
		}
	}
}
