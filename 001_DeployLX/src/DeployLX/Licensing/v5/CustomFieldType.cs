namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// What a registration field is: a line of text, several lines, a hidden password, a checkbox,
	/// a header over the fields after it, or a control of the vendor's (ICustomField). Licence files
	/// store it as its number.
	/// </summary>
	internal enum CustomFieldType
	{
		Text,
		MultiLine,
		Password,
		Checkbox,
		Header,
		Custom
	}
}
