namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A field the registration page asks for besides name, organisation and serial number: the
	/// name its value is stored under, the label shown, its kind, and for a Custom field the type
	/// name of the control that shows it.
	/// </summary>
	internal sealed class CustomRegistrationField
	{
		private readonly string name;
		private readonly string displayName;
		private readonly CustomFieldType fieldType;
		private readonly string customType;

		public CustomRegistrationField(string name, string displayName, CustomFieldType fieldType, string customType)
		{
			this.name = name;
			this.displayName = displayName;
			this.fieldType = fieldType;
			this.customType = customType;
		}

		public string GetName() { return this.name; }

		public string GetDisplayName() { return this.displayName; }

		public CustomFieldType GetFieldType() { return this.fieldType; }

		public string GetCustomType() { return this.customType; }
	}
}
