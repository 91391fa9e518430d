using System;
using System.Xml;
using LicenseAttributes;
using Localization;
using ns0;
using ns30;
using ns5;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A period of use: it runs for its days from the first time it is validated, a date it keeps
	/// in the persistent store, and is refused, and displays Expired, once they have passed. A clock
	/// set back before the latest use it saw makes it MaybeExpired and refused, unless the product
	/// says not to check the clock. A trial or beta above it reads its expiry from its display mode.
	/// </summary>
	[Serializable]
	internal class PeriodLimit : Limit, IExtendableLimit
	{
		private int days;

		public override ValidationResult Validate(LicenseContext context)
		{
			if (IsClockSetBack(context)) return context.ReportError("E_ClockSetBack", this);
			long now = context.GetCurrentDate().Ticks;
			if ((long)GetPersistentData("FirstUse", 0L, PersistentDataLocationType.SharedOrUser) == 0) SetPersistentData("FirstUse", now, PersistentDataLocationType.SharedOrUser);
			if (now > LastUse()) SetPersistentData("LastUse", now, PersistentDataLocationType.SharedOrUser);
			if (DaysLeft(context) <= 0) return context.ReportError("E_PeriodExpired", this, this.days);
			return base.Validate(context);
		}

		public override DisplayMode GetUsageState(LicenseContext context)
		{
			if (IsClockSetBack(context)) return DisplayMode.MaybeExpired;
			return DaysLeft(context) <= 0 ? DisplayMode.Expired : base.GetUsageState(context);
		}

		public string imethod_16(LicenseContext context)
		{
			int left = DaysLeft(context);
			return left > 0 ? Localizer.GetResString("M_DaysLeft", left, this.days) : Localizer.GetResString("M_PeriodExpired");
		}

		public void imethod_17(LicenseContext context, out int minimum, out int maximum, out int remaining)
		{
			minimum = 0;
			maximum = this.days;
			remaining = Math.Max(0, DaysLeft(context));
		}

		/// <summary>
		/// The days left, a part of a day counting as one.
		/// </summary>
		private int DaysLeft(LicenseContext context)
		{
			return (int)Math.Ceiling((new DateTime(FirstUse(context)).AddDays(this.days) - context.GetCurrentDate()).TotalDays);
		}

		/// <summary>
		/// The ticks of the first use, or of now before there has been one.
		/// </summary>
		private long FirstUse(LicenseContext context)
		{
			long first = (long)GetPersistentData("FirstUse", 0L, PersistentDataLocationType.SharedOrUser);
			return first == 0 ? context.GetCurrentDate().Ticks : first;
		}

		private long LastUse()
		{
			return (long)GetPersistentData("LastUse", 0L, PersistentDataLocationType.SharedOrUser);
		}

		/// <summary>
		/// The clock is more than a day behind the latest use saved, so a day's drift or a change of
		/// summer time passes.
		/// </summary>
		private bool IsClockSetBack(LicenseContext context)
		{
			return !context.Settings.DontCheckClock && context.GetCurrentDate().AddDays(1).Ticks < LastUse();
		}

		protected override bool ReadSettings(XmlReader reader)
		{
			this.days = Toolbox.ParseInt(reader.GetAttribute("days"));
			return base.ReadSettings(reader);
		}

		protected override bool WriteSettings(XmlWriter writer, LicenseFormat format)
		{
			writer.WriteAttributeString("days", this.days.ToString());
			return base.WriteSettings(writer, format);
		}
	}
}
