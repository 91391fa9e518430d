namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A control of the vendor's that shows a Custom registration field (created by its type name,
	/// without arguments).
	/// </summary>
	internal interface ICustomField
	{
		/// <summary>
		/// The field named name has a value.
		/// </summary>
		bool imethod_0(string name);

		/// <summary>
		/// Stores the field's value in values.
		/// </summary>
		void imethod_1(string name, LicenseValuesDictionary values);

		/// <summary>
		/// Shows the value values holds for the field.
		/// </summary>
		void imethod_2(string name, LicenseValuesDictionary values);
	}
}
