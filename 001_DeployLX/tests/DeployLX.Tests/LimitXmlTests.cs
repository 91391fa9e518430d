/*
 * Checks that licence limits survive the XML round trip. Most cases read a licence holding one
 * limit and write it back, expecting the same text exactly, so attribute order, nested limits and
 * child elements must all be kept. One case reads a delayed limit straight into a probe subclass.
 * Another shows that the older LicenseFormat.const_1 output adds a requirement element after a
 * virtual-machine limit. The last checks that any limit that cannot be read fails the whole
 * licence with one message naming its id.
 */
using DeployLX.Licensing.v5;
using Xunit;

namespace DeployLX.Tests
{
	public class LimitXmlTests
	{
		/// <summary>
		/// Head and Tail wrap each limit as the only content of licence L-1, and that id is what
		/// the read-failure message names.
		/// </summary>
		private const string Head = "<LicenseFile><License id=\"L-1\" productId=\"P\" componentId=\"C\">";
		private const string Tail = "</License></LicenseFile>";

		[Theory]
		[InlineData("<Limit type=\"Application\" />")]
		[InlineData("<Limit type=\"Application\" allowedInstances=\"3\" />")]
		[InlineData("<Limit type=\"Application\" allowedInstances=\"2\"><Limit type=\"Runtime\" /></Limit>")]
		[InlineData("<Limit type=\"Service\" allowed=\"6\"><Service name=\"Worker.exe\" /><Service name=\"Agent\" /></Limit>")]
		[InlineData("<Limit type=\"Designtime\" dotNetCommandIsHost=\"false\"><Host name=\"Designer.exe\" /><Limit type=\"Version\" maximum=\"2.0\" minimum=\"1.0\" /></Limit>")]
		[InlineData("<Limit type=\"Runtime\"><Host name=\"Studio\" /></Limit>")]
		[InlineData("<Limit type=\"Version\" maximum=\"3.0\" minimum=\"2.0\" checkFileVersion=\"true\" />")]
		[InlineData("<Limit type=\"Virtual Machine\" allowedStates=\"Physical,Unknown\" />")]
		public void Each_limit_writes_back_what_it_read(string limit)
		{
			LicenseFile file = Licences.Read(Head + limit + Tail);

			// Comparing with the exact input means the Default writer must add nothing, drop
			// nothing and keep the source's attribute order.
			Assert.Equal(Head + limit + Tail, Licences.Write(file, LicenseFormat.Default));
		}

		[Fact]
		public void A_delayed_limit_reads_its_children_once_though_its_own_hook_leaves_them()
		{
			const string limit = "<Limit type=\"PostponedCheck\" delayValidation=\"true\"><Limit type=\"Runtime\" /><Limit type=\"Designtime\" /></Limit>";
			DelayedProbe probe = new DelayedProbe();

			// The probe is filled directly from the limit text, with no licence around it.
			Licences.ReadLimit(probe, limit);

			// The expected text has each child limit exactly once, so reading the delayed limit
			// must neither drop nor duplicate its children, although the probe overrides only the
			// delayed validation.
			Assert.Equal(limit, Licences.Write(writer => probe.WriteXml(writer, LicenseFormat.Default)));
		}

		[Fact]
		public void A_virtual_machine_limit_written_for_earlier_readers_records_the_runtime_version_it_needs()
		{
			LicenseFile file = Licences.Read(Head + "<Limit type=\"Virtual Machine\" />" + Tail);

			// Only the earlier format appends a Requires element with version 5.0 after the limit;
			// the Default output has no such element.
			Assert.Equal(Head + "<Limit type=\"Virtual Machine\" /><Requires version=\"5.0\" />" + Tail, Licences.Write(file, LicenseFormat.const_1));
			Assert.Equal(Head + "<Limit type=\"Virtual Machine\" />" + Tail, Licences.Write(file, LicenseFormat.Default));
		}

		[Theory]
		[InlineData("<Limit type=\"Unheard Of\" />")]
		[InlineData("<Limit type=\"Version\" />")]
		[InlineData("<Limit type=\"Service\"><Service /></Limit>")]
		public void A_licence_with_a_limit_that_cannot_be_read_is_not_read(string limit)
		{
			// The cases are an unknown type, a Version limit with neither bound and a Service
			// child with no name; each gives the same licence-level message.
			SecureLicenseException error = Assert.Throws<SecureLicenseException>(() => Licences.Read(Head + limit + Tail));

			Assert.Equal("A limit of licence L-1 could not be read.", error.Message);
		}

		private sealed class DelayedProbe : DelayedLimit
		{
			public override string LimitName { get { return "PostponedCheck"; } }

			/// <summary>
			/// Reports a fixed error id through the tracer; the tests here only read and write the
			/// probe and never validate it.
			/// </summary>
			protected internal override ValidationResult ValidateDelayed(LicenseAttributes.LicenseContext tracer)
			{
				return tracer.Report("E_PostponedCheck", this);
			}
		}
	}
}
