using System;
using System.Text;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// One entry of a validation report: an error id resolved to its message (held as a
	/// SecureLicenseException, with its cause), the limit (by its LimitName), licence (by its id) or
	/// object it came from, and the records under it.
	/// </summary>
	[Serializable]
	internal sealed class ValidationRecord
	{
		private readonly SecureLicenseException error;
		private readonly string source;
		private readonly ValidationRecordCollection subRecords = new ValidationRecordCollection();

		public ValidationRecord(string errorId, object source, Exception exception, ErrorSeverity severity) : this(errorId, source, exception, severity, null)
		{
		}

		internal ValidationRecord(string errorId, object source, Exception exception, ErrorSeverity severity, object[] args)
		{
			this.error = new SecureLicenseException(errorId, exception, severity, args);
			Limit limit = source as Limit;
			SecureLicense license = source as SecureLicense;
			this.source = limit != null ? limit.LimitName : license != null ? license.LicenseKey : (source == null ? null : source.ToString());
		}

		public ValidationRecordCollection GetSubRecords()
		{
			return this.subRecords;
		}

		/// <summary>
		/// The header, then the message of each record under this one, a line each.
		/// </summary>
		public string GetSummary(string header)
		{
			StringBuilder text = new StringBuilder(header);
			foreach (ValidationRecord record in this.subRecords) text.Append(Environment.NewLine).Append(" - ").Append(record.error.Message);
			return text.ToString();
		}

		/// <summary>
		/// The full report: error id, severity, message and source, the detail and the cause, then
		/// the records under this one, indented.
		/// </summary>
		public override string ToString()
		{
			StringBuilder text = new StringBuilder();
			text.AppendFormat("[{0}, {1}] {2}", this.error.ErrorId, this.error.Severity, this.error.Message);
			if (this.source != null) text.AppendFormat(" ({0})", this.source);
			if (this.error.DetailedMessage != null) text.Append(Environment.NewLine).Append('\t').Append(this.error.DetailedMessage);
			if (this.error.InnerException != null) text.Append(Environment.NewLine).Append('\t').Append(SecureLicenseException.FormatException(this.error.InnerException));
			foreach (ValidationRecord record in this.subRecords) text.Append(Environment.NewLine).Append('\t').Append(record.ToString().Replace(Environment.NewLine, Environment.NewLine + "\t"));
			return text.ToString();
		}
	}
}
