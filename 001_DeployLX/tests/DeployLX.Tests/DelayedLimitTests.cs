/*
 * Checks how a DelayedLimit postpones its check, using PostponedCheck, whose postponed check
 * counts its runs and always refuses. With delayValidation set and a DelayedValidationFailed
 * listener, Validate and ValidateOnce pass without checking until the context's ValidateDelayed
 * runs the check and tells the listener. With no listener, or with no delay, the refusal comes
 * from Validate at once.
 */
using System;
using DeployLX.Licensing.v5;
using LicenseAttributes;
using Xunit;

namespace DeployLX.Tests
{
	public class DelayedLimitTests
	{
		[Fact]
		public void A_delayed_check_is_postponed_to_the_delayed_pass_which_tells_its_listeners_of_the_refusal()
		{
			PostponedCheck limit = new PostponedCheck();
			Licences.ReadLimit(limit, "<Limit type=\"PostponedCheck\" delayValidation=\"true\" />");
			int told = 0;
			// This listener is what allows the check to be postponed; the second test shows the
			// refusal without one.
			limit.DelayedValidationFailed += (sender, e) => told++;
			LicenseContext context = Licences.Context();

			Assert.Equal(ValidationResult.Valid, limit.Validate(context));
			Assert.Equal(ValidationResult.Valid, limit.ValidateOnce(context));
			Assert.Equal(0, limit.Checks);
			Assert.Empty(context.ValidationRecord.GetSubRecords());

			Assert.Equal(ValidationResult.Invalid, context.ValidateDelayed());
			Assert.Equal(1, limit.Checks);
			Assert.Equal(1, told);
			Assert.StartsWith("[E_PostponedCheck, Normal]", context.ValidationRecord.GetSubRecords()[0].ToString());
		}

		[Fact]
		public void A_delayed_check_nobody_listens_to_is_refused()
		{
			PostponedCheck limit = new PostponedCheck();
			Licences.ReadLimit(limit, "<Limit type=\"PostponedCheck\" delayValidation=\"true\" />");
			LicenseContext context = Licences.Context();

			Assert.Equal(ValidationResult.Invalid, limit.Validate(context));
			Assert.StartsWith("[E_DelayedWithoutListeners, Normal] The check is postponed, but nothing listens for its result.", context.ValidationRecord.GetSubRecords()[0].ToString());
		}

		[Fact]
		public void Without_delay_the_check_runs_at_once_and_a_refusal_clears_the_validated_marks()
		{
			PostponedCheck limit = new PostponedCheck();
			LicenseContext context = Licences.Context();

			Assert.Equal(ValidationResult.Invalid, limit.Validate(context));
			Assert.Equal(1, limit.Checks);
			// After the refusal, the context's state holds no validated marks.
			Assert.Empty(context.GetState());
		}

		/// <summary>
		/// A delayed limit whose postponed check always refuses.
		/// </summary>
		private sealed class PostponedCheck : DelayedLimit
		{
			/// <summary>
			/// Counts how many times the postponed check ran, so a test can prove it did not run
			/// early.
			/// </summary>
			public int Checks;

			protected internal override ValidationResult ValidateDelayed(LicenseContext tracer)
			{
				Checks++;
				return tracer.Report("E_PostponedCheck", this);
			}
		}
	}
}
