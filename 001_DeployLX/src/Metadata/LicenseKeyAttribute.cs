/*
 * Assembly-level attribute holding one string, passed to its constructor and returned unchanged by
 * Value.
 */
using System;

namespace Metadata 
{
	[AttributeUsage(AttributeTargets.Assembly, AllowMultiple=false)]
	internal sealed class LicenseKeyAttribute : Attribute 
	{
		private string vendorAssembly;

		public LicenseKeyAttribute(string vendorAssembly) 
		{
			this.vendorAssembly = vendorAssembly;
		}

		public string Value 
		{
			get { return this.vendorAssembly; }
		}
	}
}
