/*
 * Checks that each built-in limit refuses what its licence does not allow and records why. Limits
 * are read from XML into a licence under a fresh productId. Each test validates the limit against
 * a new context, then asserts the result, the display state and the first sub-record's text.
 */
using System;
using System.ComponentModel;
using DeployLX.Licensing.v5;
using LicenseAttributes;
using Xunit;

namespace DeployLX.Tests
{
	public class LimitTests
	{
		[Fact]
		public void ApplicationLimit_refuses_a_second_holder_over_the_cap_until_the_first_lets_go()
		{
			// A new productId on each run, so only this test's two readings hold the Application
			// limit.
			string license = "<License id=\"L-app\" productId=\"P-" + Guid.NewGuid().ToString("N") + "\" componentId=\"C\"><Limit type=\"Application\" /></License>";
			SecureLicense first = Licences.ReadLicense(license).GetLicenses()[0];
			SecureLicense second = Licences.ReadLicense(license).GetLicenses()[0];
			LicenseContext context = Licences.Context();

			Assert.Equal(ValidationResult.Valid, first.GetLimits()[0].Validate(context));
			Assert.Equal(ValidationResult.Invalid, second.GetLimits()[0].Validate(context));
			// The second holder is over the cap while the first is still held.
			Assert.StartsWith("[E_TooManyApplications, Normal] As many copies as the licence allows are running already. (Application)", context.ValidationRecord.GetSubRecords()[0].ToString());

			// Disposing the first licence lets it go, so the second is then Valid against a new
			// context.
			first.Dispose();
			Assert.Equal(ValidationResult.Valid, second.GetLimits()[0].Validate(Licences.Context()));
			second.Dispose();
		}

		[Fact]
		public void ServiceLimit_refuses_a_process_that_is_none_of_the_allowed_kinds()
		{
			// Running as a test process matches none of the allowed kinds; the record names the
			// allowed kinds as Custom.
			Limit limit = Licences.FirstLimit("<Limit type=\"Service\" allowed=\"4\"><Service name=\"NoSuchHost.exe\" /></Limit>");
			LicenseContext context = Licences.Context();

			Assert.Equal(ValidationResult.Invalid, limit.Validate(context));
			Assert.Equal(DisplayMode.Invalid, limit.GetDisplayMode(context));
			Assert.StartsWith("[E_MustUseOnServerOrService, Normal] The licence allows use only as: Custom.", context.ValidationRecord.GetSubRecords()[0].ToString());
		}

		[Theory]
		[InlineData("Designtime", LicenseUsageMode.Runtime, "[E_DesigntimeOnly, Low] The licence allows use at design time only.")]
		[InlineData("Runtime", LicenseUsageMode.Designtime, "[E_RuntimeOnly, Low] The licence allows use at run time only.")]
		public void DesigntimeLimit_and_RuntimeLimit_refuse_the_other_usage(string type, LicenseUsageMode usage, string record)
		{
			Limit limit = Licences.FirstLimit("<Limit type=\"" + type + "\" />");
			LicenseContext context = Licences.Context(usage);

			Assert.Equal(ValidationResult.Invalid, limit.Validate(context));
			// GetUsageState reports a refused usage as Expired.
			Assert.Equal(DisplayMode.Expired, limit.GetUsageState(context));
			Assert.StartsWith(record, context.ValidationRecord.GetSubRecords()[0].ToString());
		}

		[Theory]
		[InlineData("minimum=\"2.0\" maximum=\"3.0\"", "The licence is for versions 2.0 to 3.0 only.")]
		[InlineData("minimum=\"3.0\" maximum=\"2.0\"", "The licence is for versions 3.0 to 2.0 only.")]
		[InlineData("minimum=\"0.5\" maximum=\"0.9\" checkFileVersion=\"true\"", "The licence is for versions 0.5 to 0.9 only.")]
		public void VersionLimit_refuses_an_assembly_version_outside_its_range(string bounds, string message)
		{
			Limit limit = Licences.FirstLimit("<Limit type=\"Version\" " + bounds + " />");
			LicenseContext context = Licences.Context();

			Assert.Equal(ValidationResult.Invalid, limit.Validate(context));
			Assert.Contains(message, context.ValidationRecord.GetSubRecords()[0].ToString());
		}

		[Fact]
		public void VirtualMachineLimit_refuses_a_machine_kind_the_licence_does_not_allow()
		{
			VirtualMachineLevel level = (VirtualMachineLevel)VirtualMachineDetector.smethod_0();
			string detected = level == VirtualMachineLevel.Virtual ? "Virtual" : level == VirtualMachineLevel.Physical ? "Physical" : "Unknown";
			// Picks the state that was not detected, so the limit refuses; when detection gives
			// Unknown, Physical is the one allowed.
			string other = detected == "Physical" ? "Virtual" : "Physical";
			Limit limit = Licences.FirstLimit("<Limit type=\"Virtual Machine\" allowedStates=\"" + other + "\" />");
			LicenseContext context = Licences.Context();

			Assert.Equal(ValidationResult.Invalid, limit.Validate(context));
			// State reports the detected machine kind under the same names used in allowedStates.
			Assert.Equal(detected, limit.State);
			Assert.StartsWith("[E_StateNotAllowed, Normal] The licence does not allow the state " + detected + ".", context.ValidationRecord.GetSubRecords()[0].ToString());
		}
	}
}
