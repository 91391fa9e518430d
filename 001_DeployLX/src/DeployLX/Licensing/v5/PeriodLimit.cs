using System;
using System.Collections;
using System.Xml;
using App.Collections;
using LicenseAttributes;
using Localization;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A period of use: it runs for its days from the first time it is validated, a date it keeps
	/// in the persistent store, and is refused, and displays Expired, once they have passed. A clock
	/// set back before the latest use it saw makes it MaybeExpired and refused, unless the product
	/// says not to check the clock. A trial or beta above it reads its expiry from its display mode.
	/// Its servers, when it names any, can extend it online; the period of the licence itself (not
	/// under another limit) is renewed rather than extended.
	/// </summary>
	[Serializable]
	internal class PeriodLimit : Limit, IExtendableLimit
	{
		private int days;
		private StringCollection servers = new StringCollection();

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

		public ICollection imethod_2() { return this.servers; }

		public bool imethod_9() { return this.servers.Count > 0; }

		public bool imethod_12() { return this.collection != null && this.collection.parent == null; }

		public ExtensionOperation imethod_15(LicenseContext context, bool reportErrors, EventHandler completed)
		{
			return new ExtensionOperation(new ValidationDelegate(Extend), context, reportErrors, null, completed);
		}

		/// <summary>
		/// Asks the servers in turn to extend the period. One that grants it has changed the licence
		/// it serves, so the licence is validated again (Retry); nothing here changes, so the period
		/// counts as before until a licence with more time is there. When none grants it, Invalid,
		/// with the refusals in LastRegisterRecord and, with reportErrors, in the session's record.
		/// </summary>
		private ValidationResult Extend(LicenseContext context, bool reportErrors, object[] args)
		{
			foreach (string server in this.servers)
			{
				ServerResult result = context.CallServer("EXTEND", server, this, GetLicense(), null, reportErrors);
				if (result.Succeeded() || result.ShouldRetry()) return ValidationResult.Retry;
			}
			return ValidationResult.Invalid;
		}

		/// <summary>
		/// The days left, a part of a day counting as one; never more than the period, though the
		/// first use be ahead of the clock.
		/// </summary>
		private int DaysLeft(LicenseContext context)
		{
			return Math.Min(this.days, (int)Math.Ceiling((new DateTime(FirstUse(context)).AddDays(this.days) - context.GetCurrentDate()).TotalDays));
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
			this.servers = Toolbox.ParseList(reader.GetAttribute("servers"));
			return base.ReadSettings(reader);
		}

		protected override bool WriteSettings(XmlWriter writer, LicenseFormat format)
		{
			writer.WriteAttributeString("days", this.days.ToString());
			if (this.servers.Count > 0) writer.WriteAttributeString("servers", string.Join(",", this.servers));
			return base.WriteSettings(writer, format);
		}
	}
}
