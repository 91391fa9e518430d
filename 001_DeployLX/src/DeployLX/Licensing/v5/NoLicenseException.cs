/*
 * Exception raised when no license validates for a licensing context. Its constructor builds one
 * long message from the vendor's contact details, the validation record's summary and full text,
 * optional provider details and a diagnostics block. It then stores the validation record and
 * registers itself on the context. Serialization adds only the records collection, so after
 * deserialization the licenses collection is null.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;
using System.Security;
using System.Security.Permissions;
using System.Text;

using LicenseEvents;
using Localization;
using LicenseAttributes;

namespace DeployLX.Licensing.v5
{
	[Serializable]
	internal sealed class NoLicenseException : LicenseException, ISerializable 
	{
		/// <summary>
		/// The message is computed by GetMessage before the base constructor runs, from the same
		/// context.
		/// </summary>
		internal NoLicenseException(LicenseAttributes.LicenseContext context) : base(context.ProductType, context.Instance, GetMessage(context))
		{
			this.records.SetValue(context.ValidationRecord);

			this.licenses = new SecureLicenseCollection(); 
			// Registers this exception on the context so code holding the context can reach it.
			context.NoLicenseException = this;
		}

		private NoLicenseException(SerializationInfo info, StreamingContext context) : base(info, context) 
		{
			if (info != null) 
			{
				this.records = info.GetValue("records", typeof(ValidationRecordCollection)) as ValidationRecordCollection;
			}
		}

		/// <summary>
		/// Contact parts are joined with ", " and wrapped in parentheses after the headline.
		/// Example: with a website and phone but no email, the result is headline + " (" + website
		/// text + ", " + phone text + ")". If all three are null, no parentheses appear.
		/// </summary>
		private static string GetMessage(LicenseAttributes.LicenseContext context) 
		{
			LicenseInfo provider = context.ToolboxProvider;
			
			StringBuilder builder = new StringBuilder();
			if (provider.Website != null) builder.Append(Localizer.GetResString("M_NoLicenseWebsite", provider.Website));
			if (provider.Email != null) 
			{
				if (builder.Length > 0) builder.Append(", ");
				builder.Append(Localizer.GetResString("M_NoLicenseEmail", provider.Email));
			}
			if (provider.Phone != null) 
			{
				if (builder.Length > 0) builder.Append(", ");
				builder.Append(Localizer.GetResString("M_NoLicensePhone", provider.Phone));
			}
			
			if (builder.Length > 0) 
			{
				builder.Insert(0, " (");
				builder.Append(')');
			}
			// Inserted at position 0 so the headline comes before the contact part built above.
			builder.Insert(0, Localizer.GetResString("E_NoLicense", provider.Product, provider.Company));

			builder.Append(Environment.NewLine);
			builder.Append(Environment.NewLine);
			builder.Append(Localizer.GetResString("M_NoLicenseSummary"));

			builder.Append(Environment.NewLine);	
			builder.Append(Environment.NewLine);
			builder.Append(context.ValidationRecord.GetSummary(Localizer.GetResString("E_NoLicensesFoundSummary")));

			builder.Append(Environment.NewLine);
			builder.Append(Environment.NewLine);
			builder.Append(Localizer.GetResString("M_NoLicenseReason"));

			builder.Append(Environment.NewLine as string);
			builder.Append(Environment.NewLine);
			builder.Append(context.ValidationRecord);

			// Provider return details are added only when the context's settings ask for them.
			if (context.Settings.IncludeDetails)
			{
                builder.Append(Toolbox.GetProviderReturnInfo(null, null, context));
            }

			// The diagnostics text is framed by banner lines naming the machine from
			// Environment.MachineName.
			builder.AppendFormat("\r\n****************************************************\r\nDIAGNOSTICS: {0}\r\n****************************************************\r\n",
				Environment.MachineName);
			builder.Append(context.Diagnostics);
			builder.AppendFormat("\r\n****************************************************\r\nEND DIAGNOSTICS: {0}\r\n****************************************************\r\n",
				Environment.MachineName);
			return builder.ToString();
		}

		[SecurityCritical]
		[SecurityPermission(SecurityAction.LinkDemand, SerializationFormatter=true)]
		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			if (info != null) 
			{
				info.AddValue("records", this.records);
			}
		}

		/// <summary>
		/// The initializer serves the normal constructor; the deserializing constructor replaces it
		/// with the stored collection.
		/// </summary>
		private readonly ValidationRecordCollection records = new ValidationRecordCollection();
		private readonly SecureLicenseCollection licenses;

		public SecureLicenseCollection Licenses 
		{
			get { return this.licenses; }
		}
	}
}
