namespace DeployLX.Licensing.v5
{
	internal enum TriBoolValue
	{
		Default,
		Yes,
		No
	}

	/// <summary>
	/// Yes, No, or Default: whatever the one who reads it takes as default.
	/// </summary>
	internal sealed class TriBool
	{
		private readonly TriBoolValue value;

		private TriBool(TriBoolValue value)
		{
			this.value = value;
		}

		public static TriBool Create(TriBoolValue value) { return new TriBool(value); }

		public static TriBool FromBool(bool value) { return Create(value ? TriBoolValue.Yes : TriBoolValue.No); }

		public static bool AreEqual(TriBool a, TriBool b) { return a.value == b.value; }

		/// <summary>
		/// Yes as true, No as false, Default as defaultValue.
		/// </summary>
		public bool ToBool(bool defaultValue)
		{
			return this.value == TriBoolValue.Default ? defaultValue : this.value == TriBoolValue.Yes;
		}
	}
}
