/*
 * Holds the records under one validation entry (ValidationRecord.GetSubRecords) and can be built
 * from an array of them. ToString joins the full report of each record, one after another on new
 * lines.
 */
using System;
using System.Collections.ObjectModel;

namespace DeployLX.Licensing.v5
{
	[Serializable]
	internal sealed class ValidationRecordCollection : Collection<ValidationRecord>
	{
		public ValidationRecordCollection()
		{
		}

		/// <summary>
		/// The array is copied into a new list, so the collection stays growable and apart from the
		/// caller's array; a null array throws.
		/// </summary>
		public ValidationRecordCollection(ValidationRecord[] records) : base(new System.Collections.Generic.List<ValidationRecord>(records))
		{
		}

		/// <summary>
		/// Makes the record the only one in the collection; null empties it.
		/// </summary>
		public void SetValue(ValidationRecord record)
		{
			Clear();
			if (record != null) Add(record);
		}

		public void AddRecord(string errorId, object source, Exception exception, ErrorSeverity severity)
		{
			Add(new ValidationRecord(errorId, source, exception, severity));
		}

		public override string ToString()
		{
			string[] lines = new string[Count];
			for (int i = 0; i < Count; i++) lines[i] = this[i].ToString();
			return string.Join(Environment.NewLine, lines);
		}
	}
}
