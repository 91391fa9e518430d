using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Xml;
using LicenseAttributes;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The limits of a licence or of a parent limit, in the order they run; the collection a limit
	/// is added to is its owner.
	/// </summary>
	[Serializable]
	internal sealed class LimitCollection : Collection<Limit>
	{
		internal readonly SecureLicense license;
		internal readonly Limit parent;

		internal LimitCollection(SecureLicense license)
		{
			this.license = license;
		}

		internal LimitCollection(Limit parent)
		{
			this.parent = parent;
		}

		internal SecureLicense GetLicense()
		{
			return this.parent != null ? this.parent.GetLicense() : this.license;
		}

		protected override void InsertItem(int index, Limit item)
		{
			base.InsertItem(index, item);
			item.collection = this;
		}

		/// <summary>
		/// Runs Validate, or ValidateOnce when once is set, of each limit in order; the first result
		/// that is not Valid ends it.
		/// </summary>
		internal ValidationResult Validate(LicenseContext context, bool once)
		{
			foreach (Limit limit in this)
			{
				ValidationResult result = once ? limit.ValidateOnce(context) : limit.Validate(context);
				if (result != ValidationResult.Valid) return result;
			}
			return ValidationResult.Valid;
		}

		/// <summary>
		/// The limits that are of type, in order; with recursive, each followed by those of type
		/// under it.
		/// </summary>
		public Limit[] method_12(Type type, bool recursive)
		{
			List<Limit> found = new List<Limit>();
			foreach (Limit limit in this)
			{
				if (type.IsInstanceOfType(limit)) found.Add(limit);
				if (recursive) found.AddRange(limit.method_9().method_12(type, true));
			}
			return found.ToArray();
		}

		public Limit[] FindLimits(Type type, bool recursive) { return method_12(type, recursive); }

		/// <summary>
		/// The first limit that is of type (with recursive, at any depth), or null.
		/// </summary>
		public Limit FindLimit(Type type, bool recursive)
		{
			Limit[] found = method_12(type, recursive);
			return found.Length == 0 ? null : found[0];
		}

		public Limit method_14(Type type, bool recursive) { return FindLimit(type, recursive); }

		/// <summary>
		/// The limits that run out (IExtendableLimit), each followed by those under it; with
		/// extendableOnly, those of them that can be extended.
		/// </summary>
		public Limit[] method_24(bool extendableOnly)
		{
			List<Limit> found = new List<Limit>();
			foreach (Limit limit in method_12(typeof(IExtendableLimit), true))
			{
				if (!extendableOnly || ((IExtendableLimit)limit).imethod_9()) found.Add(limit);
			}
			return found.ToArray();
		}

		public Limit[] method_25() { return method_24(false); }

		/// <summary>
		/// Adds a limit of the type the Limit element the reader is on names, and reads it from the
		/// element; an unknown type fails.
		/// </summary>
		internal bool ReadLimit(XmlReader reader)
		{
			Limit limit = LimitFactory.Create(reader.GetAttribute("type"));
			if (limit == null) return false;
			Add(limit);
			return limit.ReadXml(reader);
		}
	}
}
