/*
 * Attribute placed on an assembly or class to declare vendor contact details, product identity and
 * reporting options, all stored in one LicenseInfo. GetInfoForType reads the attribute from a
 * type's assembly and fills the gaps from standard assembly attributes. The company comes from
 * AssemblyCompany or a localized generic text; the product from AssemblyProduct, then
 * AssemblyTitle, then the assembly name; the version from the assembly version. The result is
 * cached per assembly full name, so later calls return the same LicenseInfo object.
 */
using System;
using System.Collections;
using System.Reflection;

using DeployLX.Licensing.v5;
using Localization;

namespace LicenseAttributes 
{
	[AttributeUsage(AttributeTargets.Class | AttributeTargets.Assembly, AllowMultiple=false, Inherited=true)]
	public sealed class LicenseInfoAttribute : Attribute 
	{
		/// <summary>
		/// When the attribute is found, this object itself becomes the cached result and is
		/// completed in place.
		/// </summary>
		internal LicenseInfo info = new LicenseInfo();

        public LicenseInfoAttribute() 
		{
			this.info.Reset();
		}
		
		public string Email 
		{
			get { return this.info.Email; }
			set { this.info.Email = value; }
		}

		public string Website
		{
			get { return this.info.Website; }
			set { this.info.Website = value; }
		}

		public string Company 
		{
			get { return this.info.Company; }
			set { this.info.Company = value; }
		}

		public string Phone
		{
			get { return this.info.Phone; }
            set { this.info.Phone = value; }
        }

		public string Product 
		{
			get { return this.info.Product; }
            set { this.info.Product = value; }
		}

		public string ProductVersion 
		{
			get { return this.info.ProductVersion; }
            set { this.info.ProductVersion = value; }
		}
		
		public bool ShowFinalErrorReport 
		{
			get { return this.info.ShowFinalErrorReport; }
            set { this.info.ShowFinalErrorReport = value; }
		}

		public string FailureReportUrl 
		{
			get { return this.info.FailureReportUrl; }
            set { this.info.FailureReportUrl = value; }
		}

		public bool UseFormEffects 
		{
			get { return this.info.UseFormEffects; }
            set { this.info.UseFormEffects = value; }
		}

		public bool IncludeDetails 
		{
			get { return this.info.IncludeDetails; }
			set { this.info.IncludeDetails = value; }
		}

		public bool IncludeAssemblies
		{
			get { return this.info.IncludeAssemblies; }
			set { this.info.IncludeAssemblies = value; }
		}

		public bool IncludeSystemInfo
		{
			get { return this.info.IncludeSystemInfo; }
			set { this.info.IncludeSystemInfo = value; }
		}

		public bool DontCheckClock 
		{
			get { return this.info.DontCheckClock; }
			set { this.info.DontCheckClock = value; }
		}

		/// <summary>
		/// Keyed by assembly full name; a missing key reads as null, and that null is what signals
		/// a cache miss.
		/// </summary>
		private static Hashtable infoCache = new Hashtable();

		private static LicenseInfo GetFromAssembly(Assembly assembly) 
		{
			LicenseInfo attrs;

			if (assembly != null && null != LicenseInfoAttribute.infoCache[assembly.FullName]) return LicenseInfoAttribute.infoCache[assembly.FullName] as LicenseInfo;

			attrs = new LicenseInfo();

			// A null assembly gets a fresh LicenseInfo that is not cached.
			if (assembly == null) return attrs;
			

			try 
			{
				LicenseInfoAttribute attr = Attribute.GetCustomAttribute(assembly, typeof(LicenseInfoAttribute)) as LicenseInfoAttribute;
				if (attr == null) attrs.Reset();
				else attrs = attr.info;

				if (attrs.Company == null) 
				{
					AssemblyCompanyAttribute companyAttr = Attribute.GetCustomAttribute(assembly, typeof(AssemblyCompanyAttribute)) as AssemblyCompanyAttribute;
					if (companyAttr != null && companyAttr.Company != null && companyAttr.Company.Length > 0) 
					{
						attrs.Company = companyAttr.Company;
					} 
					else 
					{
						attrs.Company = Localizer.GetResString("M_TheManufacturer");
					}
				}
			}
			catch 
			{
				attrs.Reset();
				attrs.Company = Localizer.GetResString("M_TheManufacturer");
			}

			#pragma warning disable 168
            // Product falls back step by step until a non-empty value is found; an exception here
            // leaves Product at whatever it had reached.
            if (attrs.Product == null) 
			{
				try 
				{
					AssemblyProductAttribute attr;
					if (null != (attr = Attribute.GetCustomAttribute(assembly, typeof(AssemblyProductAttribute)) as AssemblyProductAttribute)) 
					{
						attrs.Product = attr.Product;
					}

					if (attrs.Product == null || attrs.Product.Length == 0) 
					{
						AssemblyTitleAttribute titleAttr;
						if (null != (titleAttr = Attribute.GetCustomAttribute(assembly, typeof(AssemblyTitleAttribute)) as AssemblyTitleAttribute)) 
						{
							attrs.Product = titleAttr.Title;
						}

						if (attrs.Product == null || attrs.Product.Length == 0) 
						{
							attrs.Product = assembly.GetName().Name;
						}
					}
				}
				catch 
				{
				}
			}

			if (attrs.ProductVersion == null) attrs.ProductVersion = AssemblyVersionReader.GetVersion(assembly).ToString();

			// Empty contact strings become null because NoLicenseException.GetMessage tests only
			// for null before adding each contact part.
			if (attrs.Phone != null && attrs.Phone.Length == 0) attrs.Phone = null;
			if (attrs.Website != null && attrs.Website.Length == 0) attrs.Website = null;
			if (attrs.Email != null && attrs.Email.Length == 0) attrs.Email = null;
			
			LicenseInfoAttribute.infoCache[assembly.FullName] = attrs;

			return attrs;
		}

		/// <summary>
		/// A null type yields a blank LicenseInfo, and any exception from the lookup likewise
		/// yields a new LicenseInfo.
		/// </summary>
		internal static LicenseInfo GetInfoForType(Type type) 
		{
			try 
			{
				return GetFromAssembly(type == null ? null : type.Assembly);
			} 
			catch
			{
				return new LicenseInfo();
			}
		}
	}
}
