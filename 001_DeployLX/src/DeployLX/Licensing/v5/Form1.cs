/*
 * Implements a registration limit. It can show a registration form while a license is evaluated,
 * tracks whether the user has registered and when to remind them next, and saves all its settings
 * as XML attributes and child elements. EvaluateLicense uses ShouldShowForm to decide whether to
 * call ShowRegistration, then fails with E_NotRegistered if the limit is mandatory and still
 * unregistered. Register, reached through RegisterWithValues or asynchronously through
 * BeginRegister, picks the target license, copies the entered values into it, tries the configured
 * servers in order, may trigger activation and an upgrade serial, and then marks the limit
 * registered. Edits to the three collections are forwarded to OnCollectionChanged under property
 * names.
 */
using System;
using System.Collections;
using System.Xml;
using App.Collections;
using LicenseAttributes;
using LimitEvents;

namespace DeployLX.Licensing.v5
{
	internal class Form1 : SuperFormLimit, IProductSource, IRegistrationXml
	{
		private bool _isMandatory;

		private int _reminderPeriod;

		private readonly CustomRegistrationFieldCollection _customFields;

		/// <summary>
		/// DateTime.MinValue means no reminder is scheduled: it never holds back the form and is
		/// not written to XML.
		/// </summary>
		private DateTime _nextReminder = DateTime.MinValue;

		private string _followUpUrl;

		private string _privacyPolicyAddress;

		private string _purchaseUrl;

		private bool _canSkipServer;

		private readonly UriCollection _servers = new UriCollection();

		private int _serverRetries;

		private string _logoResource;

		private readonly StringCollection _requiredFields;

		private string _serialNumberMask;

		private bool _isRegistered;

		private bool _showActivationOption;

		private bool _autoShowForm = true;

		/// <summary>
		/// Each collection is subscribed so its edits raise change notifications named
		/// "CustomFields", "RequiredFields" and "Servers".
		/// </summary>
		public Form1()
		{
			_customFields = new CustomRegistrationFieldCollection();
			_customFields.SubscribeChanged(OnCustomFieldsChanged);
			_requiredFields = new StringCollection();
			_requiredFields.SubscribeChanged(OnRequiredFieldsChanged);
			_servers.SubscribeChanged(OnServersChanged);
		}

		private void OnRequiredFieldsChanged(object sender, CollectionChangedEventArgs e)
		{
			OnCollectionChanged(sender, "RequiredFields", e);
		}

		private void OnCustomFieldsChanged(object sender, CollectionChangedEventArgs e)
		{
			OnCollectionChanged(sender, "CustomFields", e);
		}

		[System.Runtime.CompilerServices.SpecialName]
		public bool IsMandatory()
		{
			return _isMandatory;
		}

		[System.Runtime.CompilerServices.SpecialName]
		public CustomRegistrationFieldCollection GetCustomFields()
		{
			return _customFields;
		}

		[System.Runtime.CompilerServices.SpecialName]
		public string GetPrivacyPolicyAddress()
		{
			return _privacyPolicyAddress;
		}

		[System.Runtime.CompilerServices.SpecialName]
		public string GetPurchaseUrl()
		{
			return _purchaseUrl;
		}

		/// <summary>
		/// The product URL for IProductSource is the purchase URL.
		/// </summary>
		public string GetProductUrl() { return GetPurchaseUrl(); }

		private void OnServersChanged(object sender, CollectionChangedEventArgs e)
		{
			OnCollectionChanged(sender, "Servers", e);
		}

		[System.Runtime.CompilerServices.SpecialName]
		public UriCollection GetServers()
		{
			return _servers;
		}

		[System.Runtime.CompilerServices.SpecialName]
		public int GetServerRetries()
		{
			return _serverRetries;
		}

		[System.Runtime.CompilerServices.SpecialName]
		public string GetLogoResource()
		{
			return _logoResource;
		}

		[System.Runtime.CompilerServices.SpecialName]
		public StringCollection GetRequiredFields()
		{
			return _requiredFields;
		}

		[System.Runtime.CompilerServices.SpecialName]
		public string GetSerialNumberMask()
		{
			return _serialNumberMask;
		}

		[System.Runtime.CompilerServices.SpecialName]
		public bool GetShowActivationOption()
		{
			return _showActivationOption;
		}

		[System.Runtime.CompilerServices.SpecialName]
		public override string LimitName
		{
			get { return "Registration"; }
		}

		/// <summary>
		/// While _autoShowForm is true, which is the default, the limit counts as enabled whatever
		/// the base class says.
		/// </summary>
		[System.Runtime.CompilerServices.SpecialName]
		public override bool IsEnabledByDefault()
		{
			if (_autoShowForm)
			{
				return true;
			}
			return base.IsEnabledByDefault();
		}

		/// <summary>
		/// Only the custom and required field collections have their recorded changes reset here.
		/// </summary>
		protected internal override void ResetState()
		{
			base.ResetState();
			_customFields.ResetChanges();
			_requiredFields.ResetChanges();
		}

		/// <summary>
		/// A registered limit skips the form entirely. A form result of Retry is passed on, and any
		/// other result falls through to the mandatory check. Register sets _isRegistered on
		/// success, which is what lets a mandatory limit pass.
		/// </summary>
		public override ValidationResult EvaluateLicense(LicenseContext context)
		{
			if (_isRegistered)
			{
				return base.EvaluateLicense(context);
			}
			if (IsFormNeeded(context) && context.CanShowForms())
			{
				ActivationChoice choice = ShowRegistration(context);
				if (choice == ActivationChoice.Retry)
				{
					return ValidationResult.Retry;
				}
			}
			if (_isMandatory && !_isRegistered)
			{
				return context.ReportError("E_NotRegistered", this);
			}
			return base.EvaluateLicense(context);
		}

		/// <summary>
		/// A mandatory limit always shows the form. Otherwise the form is shown only if WasShown()
		/// is false, no reminder lies in the future and _autoShowForm is set. For example, after
		/// ScheduleReminder sets the reminder to day D+7, the form stays hidden until day D+7.
		/// </summary>
		protected override bool ShouldShowForm(LicenseContext context)
		{
			if (_isMandatory)
			{
				return true;
			}
			if (!WasShown() && !(_nextReminder > context.GetCurrentDate()))
			{
				return _autoShowForm;
			}
			return false;
		}

		public override DisplayMode GetDisplayMode(LicenseContext context)
		{
			if (!_isRegistered && _autoShowForm)
			{
				return DisplayMode.ShowForm;
			}
			return base.GetDisplayMode(context);
		}

		/// <summary>
		/// Attributes come first, because XmlWriter needs them before any child element. Then come
		/// the base content and the Required, Custom and Server children. Per-user state
		/// (isRegistered, nextReminder) is written only in Normal format. Default values are left
		/// out, and ReadXmlContent reads a missing attribute back as the same default.
		/// </summary>
		protected override bool WriteXmlContent(XmlWriter writer, LicenseFormat format)
		{
			if (format == LicenseFormat.Normal && _isRegistered)
			{
				writer.WriteAttributeString("isRegistered", "true");
			}
			if (_isMandatory)
			{
				writer.WriteAttributeString("isMandatory", "true");
			}
			if (_showActivationOption)
			{
				writer.WriteAttributeString("showActivationOption", "true");
			}
			if (_canSkipServer)
			{
				writer.WriteAttributeString("canSkipServer", "true");
			}
			if (_serverRetries > 0)
			{
				writer.WriteAttributeString("serverRetries", _serverRetries.ToString());
			}
			if (!_autoShowForm)
			{
				writer.WriteAttributeString("autoShowForm", "false");
			}
			if (_reminderPeriod > 0)
			{
				writer.WriteAttributeString("reminderPeriod", _reminderPeriod.ToString());
			}
			if (format == LicenseFormat.Normal && _nextReminder != DateTime.MinValue)
			{
				writer.WriteAttributeString("nextReminder", Toolbox.FormatDate(_nextReminder));
			}
			if (_serialNumberMask != null)
			{
				writer.WriteAttributeString("serialNumberMask", _serialNumberMask);
			}
			if (_purchaseUrl != null)
			{
				writer.WriteAttributeString("purchaseUrl", _purchaseUrl);
			}
			if (_followUpUrl != null)
			{
				writer.WriteAttributeString("followUpUrl", _followUpUrl);
			}
			if (_privacyPolicyAddress != null)
			{
				writer.WriteAttributeString("privacyPolicyAddress", _privacyPolicyAddress);
			}
			if (_logoResource != null)
			{
				writer.WriteAttributeString("logoResource", _logoResource);
			}
			// If the base content fails, the write returns false before any of this limit's child
			// elements are written.
			if (!base.WriteXmlContent(writer, format))
			{
				return false;
			}
			if (_requiredFields.Count > 0)
			{
				_requiredFields.WriteXml(writer, null, "Required", "field");
			}
			foreach (CustomRegistrationField customRegistrationField in _customFields)
			{
				writer.WriteStartElement("Custom");
				// A custom field with no name makes the whole write return false.
				if (customRegistrationField.GetName() == null)
				{
					return false;
				}
				writer.WriteAttributeString("field", customRegistrationField.GetName());
				if (customRegistrationField.GetDisplayName() != null)
				{
					writer.WriteAttributeString("displayName", customRegistrationField.GetDisplayName());
				}
				// The field type is written as its integer value. customType is written only when
				// the type is Custom.
				writer.WriteAttributeString("type", ((int)customRegistrationField.GetFieldType()).ToString());
				if (customRegistrationField.GetCustomType() != null && customRegistrationField.GetFieldType() == CustomFieldType.Custom)
				{
					writer.WriteAttributeString("customType", customRegistrationField.GetCustomType());
				}
				writer.WriteEndElement();
			}
			foreach (string server in _servers)
			{
				writer.WriteStartElement("Server");
				writer.WriteAttributeString("address", server);
				writer.WriteEndElement();
			}
			return true;
		}

		/// <summary>
		/// Every field is reset from the attributes, and a missing attribute restores its default,
		/// so no value survives from an earlier load. The child elements are read next: Server,
		/// Custom, Required and Limit are handled, and any other element is skipped. The method
		/// returns false for a Server without an address, a Custom without field or type, or a
		/// child limit that fails to read.
		/// </summary>
		protected override bool ReadXmlContent(XmlReader reader)
		{
			// Clearing without events keeps a reload from reporting these collections as changed.
			_servers.ClearWithoutEvents();
			_canSkipServer = reader.GetAttribute("canSkipServer") == "true";
			string attribute = reader.GetAttribute("serverRetries");
			if (attribute != null)
			{
				_serverRetries = Toolbox.ParseInt(attribute);
			}
			else
			{
				_serverRetries = 0;
			}
			_customFields.ClearWithoutEvents();
			_requiredFields.ClearWithoutEvents();
			_isMandatory = reader.GetAttribute("isMandatory") == "true";
			// autoShowForm is true unless the attribute is exactly "false", unlike the other
			// flags, which need "true".
			_autoShowForm = reader.GetAttribute("autoShowForm") != "false";
			_isRegistered = reader.GetAttribute("isRegistered") == "true";
			_serialNumberMask = reader.GetAttribute("serialNumberMask");
			_showActivationOption = reader.GetAttribute("showActivationOption") == "true";
			attribute = reader.GetAttribute("reminderPeriod");
			if (attribute != null)
			{
				_reminderPeriod = Toolbox.ParseInt(attribute);
			}
			else
			{
				_reminderPeriod = 0;
			}
			attribute = reader.GetAttribute("nextReminder");
			if (attribute != null)
			{
				_nextReminder = Toolbox.ParseDate(attribute);
			}
			else
			{
				_nextReminder = DateTime.MinValue;
			}
			_purchaseUrl = reader.GetAttribute("purchaseUrl");
			_followUpUrl = reader.GetAttribute("followUpUrl");
			_privacyPolicyAddress = reader.GetAttribute("privacyPolicyAddress");
			_logoResource = reader.GetAttribute("logoResource");
			if (!base.ReadXmlContent(reader))
			{
				return false;
			}
			// An empty element has no children, so it is read past and loading ends here.
			if (reader.IsEmptyElement)
			{
				reader.Read();
				return true;
			}
			// Server change events are turned off while the loop adds servers and turned back on
			// after the loop.
			_servers.SetRaiseEvents(false);
			reader.Read();
			while (!reader.EOF)
			{
				if (reader.IsStartElement())
				{
					string name = reader.Name;
					if (!(name == "Server"))
					{
						if (!(name == "Custom"))
						{
							if (!(name == "Required"))
							{
								if (!(name == "Limit"))
								{
									reader.Skip();
									continue;
								}
								if (ReadChildLimit(reader))
								{
									continue;
								}
								return false;
							}
							_requiredFields.ReadXml(reader, null, "Required", "field", false);
							continue;
						}
						string fieldName = reader.GetAttribute("field");
						if (fieldName == null)
						{
							return false;
						}
						string displayName = reader.GetAttribute("displayName");
						attribute = reader.GetAttribute("type");
						if (attribute == null)
						{
							return false;
						}
						string customType = reader.GetAttribute("customType");
						// The type attribute is parsed as an int and cast to CustomFieldType.
						_customFields.Add(new CustomRegistrationField(fieldName, displayName, (CustomFieldType)Toolbox.ParseInt(attribute), customType));
						reader.Read();
					}
					else
					{
						attribute = reader.GetAttribute("address");
						if (attribute == null)
						{
							return false;
						}
						_servers.Add(attribute);
						reader.Read();
					}
				}
				else
				{
					// Any node that is not a start element, normally this element's end tag, is
					// read past and ends the loop.
					reader.Read();
					break;
				}
			}
			_servers.SetRaiseEvents(true);
			return true;
		}

		/// <summary>
		/// Shows the DEFAULT panel. The limit is marked shown after a success, or after any result
		/// when it is not mandatory, so a canceled mandatory form stays unshown.
		/// </summary>
		[Obsolete("Use SecureLicense.ShowRegistrationForm")]
		public ActivationChoice ShowRegistration(LicenseContext context)
		{
			ActivationChoice choice = ShowForm(context, "DEFAULT");
			if (choice == ActivationChoice.Success)
			{
				SetShown(true);
			}
			else if (!_isMandatory)
			{
				SetShown(true);
			}
			return choice;
		}

		/// <summary>
		/// A mandatory limit refuses to schedule a reminder. With a period of 7, the next reminder
		/// becomes today plus 7 days. A period of 0 leaves the reminder unchanged but still returns
		/// true.
		/// </summary>
		public virtual bool ScheduleReminder(LicenseContext context)
		{
			if (_isMandatory)
			{
				return false;
			}
			if (_reminderPeriod > 0)
			{
				_nextReminder = context.GetCurrentDate().AddDays((double)_reminderPeriod);
				OnPropertyChanged("NextReminder");
			}
			return true;
		}

		public virtual bool MarkRegistered(LicenseContext context)
		{
			if (_isMandatory)
			{
				return false;
			}
			_isRegistered = true;
			OnPropertyChanged("IsRegistered");
			return true;
		}

		public ValidationResult RegisterWithValues(LicenseContext context, bool reportErrors, LicenseValuesDictionary values)
		{
			return Register(context, reportErrors, new object[] { values });
		}

		/// <summary>
		/// If another license in the same file uses serial numbers, the entered serialNumber
		/// chooses which license gets registered. In that case the limit passed to the server call
		/// is null. A null license or a rejected serial returns Canceled.
		/// </summary>
		private ValidationResult Register(LicenseContext context, bool reportErrors, object[] args)
		{
			try
			{
				bool hasOtherLicenses = false;
				SecureLicense license = GetLicense();
				Limit limit = this;
				LicenseValuesDictionary values = args[0] as LicenseValuesDictionary;
				ValidationRecord record = new ValidationRecord("E_CouldNotRegister", this, null, ErrorSeverity.Normal);
				foreach (SecureLicense other in GetLicense().GetLicenseFile().GetLicenses())
				{
					if (other != GetLicense() && other.HasSerialNumbers())
					{
						hasOtherLicenses = true;
						break;
					}
				}
				if (hasOtherLicenses)
				{
					limit = null;
					string serialNumber = values["serialNumber"];
					license = FindLicenseBySerial(context, serialNumber);
					if (license == null || !license.ApplySerialNumber(context, serialNumber))
					{
						return ValidationResult.Canceled;
					}
				}
				// Every entered value is copied into the chosen license's values before any server
				// is called.
				foreach (DictionaryEntry entry in values)
				{
					license.GetValues()[entry.Key as string] = entry.Value as string;
				}
				// Servers are tried in order. A Retry from any server returns Retry at once, and
				// the first success ends the loop. Each failure adds a sub-record, which is Forced
				// unless _canSkipServer is set and the failure was a connection failure.
				if (_servers.Count > 0 && !license.HasMetaValue("DisableLicenseServerCheck"))
				{
					ServerResult serverResult = null;
					bool succeeded = false;
					foreach (string server in _servers)
					{
						serverResult = context.CallServer("REGISTER", server, limit, license, null, false);
						if (serverResult.ShouldRetry())
						{
							return ValidationResult.Retry;
						}
						if (serverResult.Succeeded())
						{
							succeeded = true;
							break;
						}
						record.GetSubRecords().AddRecord("E_CouldNotRegisterWithServer", this, serverResult.GetException(), (!_canSkipServer || !serverResult.CouldNotConnect()) ? ErrorSeverity.Forced : ErrorSeverity.Normal);
					}
					// When every server failed, the record is reported only if reportErrors is
					// set. Only the last server's result decides whether skipping applies. A
					// skipped server counts as passing registration but leaves _isRegistered
					// unset.
					if (!succeeded)
					{
						if (reportErrors)
						{
							context.AddValidationRecord(record);
						}
						if (serverResult.CouldNotConnect() && _canSkipServer)
						{
							if (_followUpUrl != null)
							{
								ClipboardHelper.OpenAddress(Toolbox.ExpandVariables(_followUpUrl, context).ToString(), true);
							}
							if (license != GetLicense())
							{
								return context.ValidateLicenseFile(license.GetLicenseFile(), license.GetLicenseInfo());
							}
							return ValidationResult.Valid;
						}
						return ValidationResult.Invalid;
					}
				}
				// Auto-activation runs only when "_autoactivate" is "true", a network is
				// available, and the license has an ActivationLimit with at least one server.
				if (values["_autoactivate"] == "true" && Toolbox.IsNetworkAvailable(null))
				{
					ActivationLimit activationLimit = license.GetLimits().FindLimit(typeof(ActivationLimit), true) as ActivationLimit;
					if (activationLimit != null && activationLimit.GetServers().Count > 0)
					{
						activationLimit.Activate(context, true, null);
					}
				}
				// An upgrade serial is applied only when a license other than this limit's own was
				// chosen. If that fails, the result is Canceled.
				if (license != GetLicense())
				{
					UpgradeLimit upgradeLimit = FindUpgradeLimit(context, license, values["upgradeSerialNumber"]);
					if (upgradeLimit != null && !upgradeLimit.ApplyUpgradeSerial(context, values["upgradeSerialNumber"]))
					{
						return ValidationResult.Canceled;
					}
				}
				// _isRegistered is set only when this limit's own license was registered, but the
				// IsRegistered notification is raised in both cases.
				if (!hasOtherLicenses)
				{
					_isRegistered = true;
				}
				OnPropertyChanged("IsRegistered");
				if (_followUpUrl != null)
				{
					ClipboardHelper.OpenAddress(Toolbox.ExpandVariables(_followUpUrl, LicenseContext.CreateVariableSource(license, context)).ToString(), true);
				}
				// When another license was registered, the result comes from validating that
				// license's file.
				if (license != GetLicense())
				{
					return context.ValidateLicenseFile(license.GetLicenseFile(), license.GetLicenseInfo());
				}
				return ValidationResult.Valid;
			}
			catch (System.Threading.ThreadAbortException)
			{
				_isMandatory = false;
				return ValidationResult.Canceled;
			}
		}

		/// <summary>
		/// The values are wrapped in an object array because Register reads them from args[0]. The
		/// completed handler is handed to the operation.
		/// </summary>
		public ExtensionOperation BeginRegister(LicenseContext context, bool reportErrors, LicenseValuesDictionary values, EventHandler completed)
		{
			return new ExtensionOperation(new ValidationDelegate(Register), context, reportErrors, new object[] { values }, completed);
		}

		/// <summary>
		/// Only other licenses that use serial numbers and can license the context's type are
		/// candidates, and the first one whose serial validates is returned. If there were
		/// candidates but none matched, E_InvalidSerialNumber is reported with the masked serial
		/// and the result is null. With no candidates at all, this limit's own license is returned.
		/// </summary>
		public SecureLicense FindLicenseBySerial(LicenseContext context, string serialNumber)
		{
			Guard.NotNull(context, "context");
			Guard.NotNull(serialNumber, "serialNumber");
			bool flag = false;
			foreach (SecureLicense item in GetLicense().GetLicenseFile().GetLicenses())
			{
				if (item.HasSerialNumbers() && item != GetLicense() && item.CanLicenseType(context.GetLicensedType().FullName))
				{
					flag = true;
					if (item.IsValidSerialNumber(context, serialNumber))
					{
						return item;
					}
				}
			}
			if (flag)
			{
				context.ReportError("E_InvalidSerialNumber", this, SecureLicense.MaskSerialNumber(serialNumber));
				return null;
			}
			return GetLicense();
		}

		/// <summary>
		/// A null serial returns null without any check. The serial is checked against each
		/// UpgradeLimit's seed in turn, and the out values are discarded. An error is reported only
		/// if the license uses serial numbers and has at least one upgrade limit.
		/// </summary>
		public UpgradeLimit FindUpgradeLimit(LicenseContext context, SecureLicense license, string serialNumber)
		{
			Guard.NotNull(context, "context");
			Guard.NotNull(license, "license");
			if (serialNumber == null)
			{
				return null;
			}
			Limit[] array = license.GetLimits().FindLimits(typeof(UpgradeLimit), true);
			UpgradeLimit upgradeLimit;
			foreach (Limit item in array)
			{
				upgradeLimit = (UpgradeLimit)item;
				if (context.CheckSerialNumber(serialNumber, upgradeLimit.GetSerialNumberSeed(), out int _, out byte[] _))
				{
					return upgradeLimit;
				}
			}
			if (license.HasSerialNumbers() && array.Length != 0)
			{
				context.ReportError("E_InvalidSerialNumber", license, SecureLicense.MaskSerialNumber(serialNumber));
			}
			return null;
		}

		/// <summary>
		/// A registered panel override for the name goes to the base class. UPGRADE uses the
		/// context's "TargetLicense" item, PRIVACYPOLICY shows the expanded privacy policy address,
		/// and DEFAULT or null gives the registration panel. Any other name also falls through to
		/// the base class.
		/// </summary>
		protected override Control3 CreatePanel(string panelName, LicenseContext context)
		{
			if (GetPanelOverrides()[panelName] == null)
			{
				if (!(panelName == "UPGRADE"))
				{
					if (!(panelName == "PRIVACYPOLICY"))
					{
						if (panelName == "DEFAULT" || panelName == null)
						{
							return new RegistrationPanel(this);
						}
					}
					else
					{
						return new InfoPanel(Toolbox.ExpandVariables(GetPrivacyPolicyAddress(), context).ToString(), null);
					}
				}
				else
				{
					return new UpgradePanel(context.GetItems()["TargetLicense"] as SecureLicense, this);
				}
			}
			return base.CreatePanel(panelName, context);
		}
	}
}
