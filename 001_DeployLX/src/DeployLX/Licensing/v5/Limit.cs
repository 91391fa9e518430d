using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Xml;
using App.Collections;
using LicenseAttributes;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A rule of a licence, with the limits under it.
	/// Validation is one chain, Validate → EvaluateLicense → ValidateState → ValidateVersion →
	/// ValidateTrial → the child limits, and GetDisplayMode → GetShowFormState → GetUsageState → the
	/// child limits: whichever of these a
	/// limit overrides, it runs once and hands on with base. ValidateOnce runs once per validation,
	/// after every limit of the licence has passed Validate.
	/// XML is one chain too: ReadXml reads the attributes of the base, then ReadConfiguration →
	/// ReadXmlContent → ReadSettings each read the attributes their overrides own; the children are
	/// read once, by ReadXmlChildren (or an override reading them itself), on a reader that ends with
	/// this limit's element. Writing runs the same hooks, then writes the children.
	/// </summary>
	[Serializable]
	internal abstract class Limit : IDisposable
	{
		private readonly LimitCollection limits;
		[NonSerialized] internal LimitCollection collection;
		private string[] allowedStates;

		[field: NonSerialized] public event PropertyChangedEventHandler PropertyChanged;

		/// <summary>
		/// Told when the delayed pass refuses this limit; a delayed check needs a listener.
		/// </summary>
		[field: NonSerialized] public event EventHandler DelayedValidationFailed;

		protected Limit()
		{
			this.limits = new LimitCollection(this);
		}

		/// <summary>
		/// The class name without its "Limit" ending.
		/// </summary>
		public virtual string DisplayName
		{
			get
			{
				string name = GetType().Name;
				return name.EndsWith("Limit") ? name.Substring(0, name.Length - 5) : name;
			}
		}

		/// <summary>
		/// The name the limit is written under and created by (LimitFactory).
		/// </summary>
		public virtual string LimitName { get { return DisplayName; } }

		public virtual string GetValueText() { return null; }

		public virtual string AllowedTypesText() { return null; }

		/// <summary>
		/// The state the limit found, checked against the licence's allowed states; null for a limit
		/// without states.
		/// </summary>
		public virtual string State { get { return null; } }

		public virtual IList<string> ValidStates { get { return null; } }

		public virtual bool IsTrialPeriod { get { return false; } }

		/// <summary>
		/// The limits under this one.
		/// </summary>
		public LimitCollection method_9() { return this.limits; }

		public SecureLicense GetLicense()
		{
			return this.collection == null ? null : this.collection.GetLicense();
		}

		public SecureLicense imethod_4() { return GetLicense(); }

		/// <summary>
		/// Names this limit by its place, the same in every process: the parent's key, or the licence
		/// id, then the limit's index, e.g. "L-1.0.2". A limit outside a licence has its LimitName.
		/// </summary>
		public string GetUniqueKey()
		{
			if (this.collection == null) return LimitName;
			string owner = this.collection.parent != null ? this.collection.parent.GetUniqueKey() : this.collection.license.LicenseKey;
			return owner + "." + this.collection.IndexOf(this);
		}

		public ICollection GetListeners()
		{
			return DelayedValidationFailed == null ? null : DelayedValidationFailed.GetInvocationList();
		}

		internal void OnDelayedValidationFailed(EventArgs e)
		{
			if (DelayedValidationFailed != null) DelayedValidationFailed(this, e);
		}

		protected void OnPropertyChanged(object sender, string propertyName, CollectionChangedEventArgs e)
		{
			if (PropertyChanged != null) PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
		}

		protected void OnCollectionChanged(object sender, string propertyName, CollectionChangedEventArgs e) { OnPropertyChanged(sender, propertyName, e); }

		protected void OnPropertyChanged(string propertyName) { OnPropertyChanged(this, propertyName, null); }

		public virtual ValidationResult Validate(LicenseContext context)
		{
			return EvaluateLicense(context);
		}

		public virtual ValidationResult EvaluateLicense(LicenseContext context)
		{
			return ValidateState(context);
		}

		/// <summary>
		/// Refuses a State the licence does not allow, when it names allowed states.
		/// </summary>
		public virtual ValidationResult ValidateState(LicenseContext context)
		{
			if (this.allowedStates != null && Array.IndexOf(this.allowedStates, State) < 0) return context.ReportError("E_StateNotAllowed", this, State);
			return ValidateVersion(context);
		}

		public virtual ValidationResult ValidateVersion(LicenseContext context)
		{
			return ValidateTrial(context);
		}

		public virtual ValidationResult ValidateTrial(LicenseContext context)
		{
			return this.limits.Validate(context, false);
		}

		public virtual ValidationResult ValidateOnce(LicenseContext context)
		{
			return this.limits.Validate(context, true);
		}

		public virtual DisplayMode GetDisplayMode(LicenseContext context)
		{
			return GetShowFormState(context);
		}

		public virtual DisplayMode GetShowFormState(LicenseContext context)
		{
			return GetUsageState(context);
		}

		/// <summary>
		/// The first child limit's mode that is not Valid, or Valid.
		/// </summary>
		public virtual DisplayMode GetUsageState(LicenseContext context)
		{
			foreach (Limit limit in this.limits)
			{
				DisplayMode mode = limit.GetDisplayMode(context);
				if (mode != DisplayMode.Valid) return mode;
			}
			return DisplayMode.Valid;
		}

		/// <summary>
		/// Reads the limit from the Limit element the reader is on and moves past it.
		/// </summary>
		internal bool ReadXml(XmlReader reader)
		{
			Reset();
			string states = reader.GetAttribute("allowedStates");
			this.allowedStates = states == null ? null : states.Split(',');
			bool read;
			using (XmlReader element = reader.ReadSubtree())
			{
				element.Read();
				read = ReadConfiguration(element) && ReadXmlChildren(element);
			}
			reader.Read();
			return read;
		}

		protected virtual bool ReadConfiguration(XmlReader reader)
		{
			return ReadXmlContent(reader);
		}

		protected virtual bool ReadXmlContent(XmlReader reader)
		{
			return ReadSettings(reader);
		}

		protected virtual bool ReadSettings(XmlReader reader)
		{
			return true;
		}

		/// <summary>
		/// Reads the child limits, skipping other elements, to the end of this limit's element; the
		/// reader ends there, so once that is read a second call reads nothing.
		/// </summary>
		protected bool ReadXmlChildren(XmlReader reader)
		{
			if (reader.IsEmptyElement)
			{
				reader.Read();
				return true;
			}
			reader.Read();
			while (reader.IsStartElement())
			{
				if (reader.Name != "Limit") reader.Skip();
				else if (!ReadChildLimit(reader)) return false;
			}
			reader.Read();
			return true;
		}

		protected bool method_22(XmlReader reader) { return ReadXmlChildren(reader); }

		protected bool ReadChildLimits(XmlReader reader) { return ReadXmlChildren(reader); }

		/// <summary>
		/// Reads the child Limit element the reader is on.
		/// </summary>
		protected bool ReadChildLimit(XmlReader reader)
		{
			return this.limits.ReadLimit(reader);
		}

		protected bool ReadBaseXmlChild(XmlReader reader) { return ReadChildLimit(reader); }

		internal bool WriteXml(XmlWriter writer, LicenseFormat format)
		{
			writer.WriteStartElement("Limit");
			writer.WriteAttributeString("type", LimitName);
			if (this.allowedStates != null) writer.WriteAttributeString("allowedStates", string.Join(",", this.allowedStates));
			if (!WriteConfiguration(writer, format)) return false;
			foreach (Limit limit in this.limits)
			{
				if (!limit.WriteXml(writer, format)) return false;
			}
			writer.WriteEndElement();
			return true;
		}

		protected virtual bool WriteConfiguration(XmlWriter writer, LicenseFormat format)
		{
			return WriteXmlContent(writer, format);
		}

		protected virtual bool WriteXmlContent(XmlWriter writer, LicenseFormat format)
		{
			return WriteSettings(writer, format);
		}

		protected virtual bool WriteSettings(XmlWriter writer, LicenseFormat format)
		{
			return true;
		}

		/// <summary>
		/// Marks the licence as needing at least this runtime version to be read.
		/// </summary>
		protected void method_29(Version version)
		{
			if (GetLicense() != null) GetLicense().RequireVersion(version);
		}

		/// <summary>
		/// The value stored under name for this limit (its GetUniqueKey) in the persistent store, as
		/// the type of defaultValue; defaultValue when none is stored. Values outlive the process.
		/// </summary>
		public object GetPersistentData(string name, object defaultValue, PersistentDataLocationType location)
		{
			string text = PersistentStore.Read(GetUniqueKey(), name);
			return text == null ? defaultValue : Convert.ChangeType(text, defaultValue == null ? typeof(string) : defaultValue.GetType(), CultureInfo.InvariantCulture);
		}

		public object method_24(string name, object defaultValue, PersistentDataLocationType location) { return GetPersistentData(name, defaultValue, location); }

		public void SetPersistentData(string name, object value, PersistentDataLocationType location)
		{
			PersistentStore.Write(GetUniqueKey(), name, Convert.ToString(value, CultureInfo.InvariantCulture));
		}

		public void method_27(string name, object value, PersistentDataLocationType location) { SetPersistentData(name, value, location); }

		/// <summary>
		/// Drops the settings and child limits, before the limit is read again.
		/// </summary>
		protected internal virtual void Reset()
		{
			this.allowedStates = null;
			this.limits.Clear();
		}

		/// <summary>
		/// Drops the state gathered in use, here and in the limits under this one.
		/// </summary>
		protected internal virtual void ResetState()
		{
			foreach (Limit limit in this.limits) limit.ResetState();
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		protected virtual void Dispose(bool disposing)
		{
			if (!disposing) return;
			foreach (Limit limit in this.limits) limit.Dispose();
		}
	}
}
