using System;
using System.Collections;
using LicenseAttributes;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A limit that runs out, such as a period of days, and tells how far it has run.
	/// </summary>
	internal interface IExtendableLimit
	{
		/// <summary>
		/// Its state in words, e.g. the days left.
		/// </summary>
		string imethod_16(LicenseContext context);

		/// <summary>
		/// Its range and what is left of it, e.g. 0 to 30 days with 12 left.
		/// </summary>
		void imethod_17(LicenseContext context, out int minimum, out int maximum, out int remaining);

		/// <summary>
		/// The servers that can extend it.
		/// </summary>
		ICollection imethod_2();

		/// <summary>
		/// It can be extended.
		/// </summary>
		bool imethod_9();

		/// <summary>
		/// An extension of it is a renewal.
		/// </summary>
		bool imethod_12();

		/// <summary>
		/// Asks its servers for an extension on a thread of its own; completed is told when it ends.
		/// </summary>
		ExtensionOperation imethod_15(LicenseContext context, bool reportErrors, EventHandler completed);
	}
}
