using System;
using System.Collections;
using System.Globalization;
using System.Numerics;
using System.Security.Cryptography;
using System.Text;
using System.Xml;
using App.Collections;
using LicenseAttributes;
using LimitEvents;
using Localization;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// Activation: the licence works on a machine once it is activated there, for one of its
	/// profiles, with an activation code the vendor signs for that machine's code. The code comes
	/// from the activation servers (online) or is typed by the user (manually); it is checked
	/// against the vendor's key, which the limit holds, and kept, so the licence stays activated
	/// from run to run. Until then the limits under this one (the "Unactivated" state's, such as a
	/// grace period) decide whether the user may postpone; the activation page shows their
	/// countdown and offers the choices the limit's options allow.
	/// </summary>
	[Serializable]
	internal class ActivationLimit : SuperFormLimit
	{
		/// <summary>
		/// The names an e-mail or copied request fills, in the order the values are given.
		/// </summary>
		public static readonly string[] EmailTemplateVariables = new string[] { "SerialNumber", "MachineCode", "ReferenceId" };

		/// <summary>
		/// The mask of a code signed with a 512-bit key: 103 characters of 5 bits each, in 21 groups.
		/// </summary>
		private static readonly string DefaultMask = string.Join("-", new string[21]).Replace("-", "CCCCC-") + "CCCCC";

		private StringCollection servers = new StringCollection();
		private ActivationProfileCollection profiles = new ActivationProfileCollection();
		private string activationKey;
		private string activationCodeMask;
		private string logoResource;
		private string emailTemplate;
		private int remindLaterDelay;
		private bool allowManualActivation = true;
		private bool hideManualActivation;
		private bool hideExtendButton;
		private bool canDeactivate;

		public StringCollection GetServers() { return this.servers; }

		public ICollection imethod_2() { return GetServers(); }

		public ActivationProfileCollection method_66() { return this.profiles; }

		public ActivationProfile[] method_37()
		{
			ActivationProfile[] list = new ActivationProfile[this.profiles.Count];
			this.profiles.CopyTo(list, 0);
			return list;
		}

		public string method_39() { return this.activationCodeMask ?? DefaultMask; }

		public string method_41() { return this.logoResource; }

		/// <summary>
		/// The seconds the remind-later button waits before it can be clicked.
		/// </summary>
		public int method_42() { return this.remindLaterDelay; }

		public bool method_43() { return this.hideExtendButton; }

		/// <summary>
		/// Manual activation stays off the page, though F7 still opens it when allowed (method_45).
		/// </summary>
		public bool method_44() { return this.hideManualActivation; }

		public bool method_45() { return this.allowManualActivation; }

		public bool method_46() { return this.canDeactivate; }

		/// <summary>
		/// The e-mail a user sends to ask for a code: a message key or the text, with the
		/// EmailTemplateVariables in braces.
		/// </summary>
		public string method_47() { return this.emailTemplate ?? "M_ActivationEmail"; }

		/// <summary>
		/// The licence was activated here before, but no kept code holds for this machine now, as
		/// after a change of hardware.
		/// </summary>
		public bool method_40()
		{
			return (bool)GetPersistentData("Activated", false, PersistentDataLocationType.SharedOrUser) && !IsActivated();
		}

		/// <summary>
		/// The user may postpone activation: there are limits for the unactivated state and none of
		/// them has run out.
		/// </summary>
		public bool method_56(LicenseContext context)
		{
			return method_9().Count > 0 && GetUsageState(context) == DisplayMode.Valid;
		}

		/// <summary>
		/// The limits in force in state: while "Unactivated", those under this one; in any other
		/// state none.
		/// </summary>
		public LimitCollection method_68(string state)
		{
			return state == "Unactivated" ? method_9() : new LimitCollection(this);
		}

		/// <summary>
		/// What the activation information page says about when activation is needed.
		/// </summary>
		public static string smethod_4(ActivationLimit limit, LicenseContext context)
		{
			Limit[] grace = limit.method_68("Unactivated").method_25();
			if (limit.method_56(context) && grace.Length > 0) return Localizer.smethod_0("UI_ActivationRequiredLater", context.method_21().Product, ((IExtendableLimit)grace[0]).imethod_16(context));
			return Localizer.smethod_0("UI_ActivationRequiredNow", context.method_21().Product);
		}

		/// <summary>
		/// Activated here, it passes. Otherwise, when forms may be shown and this one is due, the
		/// activation page asks the user: Revalidate validates the licence again, remind-later goes
		/// on as postponed, and any other close refuses. Postponed or without a form, it passes while
		/// the unactivated state's limits allow it and they pass.
		/// </summary>
		public override ValidationResult Validate(LicenseContext context)
		{
			if (IsActivated()) return ValidationResult.Valid;
			if (context.CanShowForms() && IsFormNeeded(context))
			{
				ActivationChoice choice = ShowForm(context, "DEFAULT");
				if (choice == ActivationChoice.Revalidate) return ValidationResult.Retry;
				if (IsActivated()) return ValidationResult.Valid;
				if (choice != ActivationChoice.Success) return context.ReportError("E_NotActivated", this);
			}
			if (!method_56(context)) return context.ReportError("E_ActivationRequired", this);
			return base.Validate(context);
		}

		/// <summary>
		/// Asks the activation servers in turn to activate the licence on this machine for its first
		/// profile, with the machine code, the profile, the machine's nickname (the session's
		/// MachineName) and the fields of values when it is a dictionary. A server's answer is the
		/// activation code, which must pass the check a typed one does (method_55). A server asking
		/// for it gives Retry; when none activates, Invalid, the refusals in LastRegisterRecord and,
		/// with reportErrors, in the session's record.
		/// </summary>
		public ValidationResult Activate(LicenseContext context, bool reportErrors, object values)
		{
			ActivationProfile profile = method_37()[0];
			Hashtable fields = new Hashtable();
			IDictionary extra = values as IDictionary;
			if (extra != null) foreach (DictionaryEntry entry in extra) fields[entry.Key] = entry.Value;
			fields["machineCode"] = profile.method_22().method_1();
			fields["profile"] = profile.ToString();
			fields["machineName"] = context.method_7()["MachineName"];
			foreach (string server in this.servers)
			{
				ServerResult result = context.CallServer("ACTIVATE", server, this, GetLicense(), fields, reportErrors);
				if (result.ShouldRetry()) return ValidationResult.Retry;
				if (result.Succeeded() && method_55(context, result.Answer, profile)) return ValidationResult.Valid;
			}
			return ValidationResult.Invalid;
		}

		/// <summary>
		/// Runs Activate on a thread of its own; completed is told when it ends.
		/// </summary>
		public OnlineActivationJob RequestViaHttp(LicenseContext context, bool reportErrors, object values, EventHandler completed)
		{
			return new OnlineActivationJob(new ValidationDelegate(ActivateOnline), context, reportErrors, new object[] { values }, completed);
		}

		private ValidationResult ActivateOnline(LicenseContext context, bool reportErrors, object[] args)
		{
			return Activate(context, reportErrors, args[0]);
		}

		/// <summary>
		/// Checks code, an activation code for profile on this machine; one that holds activates the
		/// licence here and is kept. Any other, mistyped or made for another machine, is refused.
		/// </summary>
		public bool method_55(LicenseContext context, string code, ActivationProfile profile)
		{
			string machineCode = profile.method_22().method_1();
			if (!IsSignedFor(code, machineCode))
			{
				LicenseContext.Info("Activation code refused for machine code {0}", machineCode);
				return false;
			}
			SetPersistentData("Code." + machineCode, code, PersistentDataLocationType.SharedOrUser);
			SetPersistentData("Activated", true, PersistentDataLocationType.SharedOrUser);
			return true;
		}

		/// <summary>
		/// The code kept for machineCode, or null.
		/// </summary>
		internal string GetSavedCode(string machineCode)
		{
			return (string)GetPersistentData("Code." + machineCode, null, PersistentDataLocationType.SharedOrUser);
		}

		private bool IsActivated()
		{
			foreach (ActivationProfile profile in this.profiles)
			{
				string machineCode = profile.method_22().method_1();
				if (IsSignedFor(GetSavedCode(machineCode), machineCode)) return true;
			}
			return false;
		}

		/// <summary>
		/// The code, its characters read as base-32 digits (SerialInfo's set; dashes and spaces
		/// apart), is the vendor's RSA signature of the SHA-256 digest of the licence id and the
		/// machine code: raised to 65537 modulo the vendor's key (activationKey, in hexadecimal) it
		/// gives the digest. Without a key no code holds.
		/// </summary>
		private bool IsSignedFor(string code, string machineCode)
		{
			if (code == null || this.activationKey == null) return false;
			BigInteger modulus = Hex(this.activationKey);
			BigInteger signature = BigInteger.Zero;
			foreach (char c in code.ToUpperInvariant())
			{
				if (c == '-' || c == ' ') continue;
				int digit = SerialInfo.Characters.IndexOf(c);
				if (digit < 0) return false;
				signature = signature * 32 + digit;
			}
			if (signature.IsZero || signature >= modulus) return false;
			byte[] digest;
			using (SHA256 sha = SHA256.Create()) digest = sha.ComputeHash(Encoding.UTF8.GetBytes(GetLicense().LicenseKey + "|" + machineCode));
			return BigInteger.ModPow(signature, 65537, modulus) == Hex(BitConverter.ToString(digest).Replace("-", ""));
		}

		private static BigInteger Hex(string digits)
		{
			return BigInteger.Parse("0" + digits, NumberStyles.HexNumber, CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// DEFAULT is the activation page; ACTIVATEONLINE, ACTIVATEMANUALLY, ACTIVATEOINFO (the
		/// information page, with what is required while not activated) and EXTEND (the online
		/// extension of the unactivated state's limits) the pages its choices open.
		/// </summary>
		protected override Control3 CreatePanel(string panelName, LicenseContext context)
		{
			if (GetPanelOverrides()[panelName] == null)
			{
				switch (panelName)
				{
					case null:
					case "DEFAULT":
						return new ActivationPanel(this);
					case "ACTIVATEONLINE":
						return new ActivateOnlinePanel(this);
					case "ACTIVATEMANUALLY":
						return new ActivateManuallyPanel(this);
					case "ACTIVATEOINFO":
						return new ActivationInfoPanel(this, !IsActivated());
					case "EXTEND":
						return new ExtendOnlinePanel(method_68("Unactivated").method_24(true));
				}
			}
			return base.CreatePanel(panelName, context);
		}

		protected override bool ReadSettings(XmlReader reader)
		{
			this.servers = Toolbox.ParseList(reader.GetAttribute("servers"));
			this.profiles = new ActivationProfileCollection();
			foreach (string reference in Toolbox.ParseList(reader.GetAttribute("profiles") ?? "1")) this.profiles.Add(new ActivationProfile(this, reference));
			this.activationKey = reader.GetAttribute("activationKey");
			this.activationCodeMask = reader.GetAttribute("activationCodeMask");
			this.logoResource = reader.GetAttribute("logoResource");
			this.emailTemplate = reader.GetAttribute("emailTemplate");
			this.remindLaterDelay = reader.GetAttribute("remindLaterDelay") == null ? 0 : Toolbox.ParseInt(reader.GetAttribute("remindLaterDelay"));
			this.allowManualActivation = reader.GetAttribute("allowManualActivation") != "false";
			this.hideManualActivation = reader.GetAttribute("hideManualActivation") == "true";
			this.hideExtendButton = reader.GetAttribute("hideExtendButton") == "true";
			this.canDeactivate = reader.GetAttribute("canDeactivate") == "true";
			return base.ReadSettings(reader);
		}

		protected override bool WriteSettings(XmlWriter writer, LicenseFormat format)
		{
			if (this.servers.Count > 0) writer.WriteAttributeString("servers", string.Join(",", this.servers));
			writer.WriteAttributeString("profiles", string.Join(",", Array.ConvertAll(method_37(), profile => profile.ToString())));
			if (this.activationKey != null) writer.WriteAttributeString("activationKey", this.activationKey);
			if (this.activationCodeMask != null) writer.WriteAttributeString("activationCodeMask", this.activationCodeMask);
			if (this.logoResource != null) writer.WriteAttributeString("logoResource", this.logoResource);
			if (this.emailTemplate != null) writer.WriteAttributeString("emailTemplate", this.emailTemplate);
			if (this.remindLaterDelay != 0) writer.WriteAttributeString("remindLaterDelay", this.remindLaterDelay.ToString(CultureInfo.InvariantCulture));
			if (!this.allowManualActivation) writer.WriteAttributeString("allowManualActivation", "false");
			if (this.hideManualActivation) writer.WriteAttributeString("hideManualActivation", "true");
			if (this.hideExtendButton) writer.WriteAttributeString("hideExtendButton", "true");
			if (this.canDeactivate) writer.WriteAttributeString("canDeactivate", "true");
			return base.WriteSettings(writer, format);
		}
	}
}
