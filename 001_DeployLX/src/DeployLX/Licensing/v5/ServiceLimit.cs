/*
 * Ties a license to whether the process runs as a service. GetServiceType classifies the process
 * as Custom (its executable name matches a listed service name), NTService (the context reports a
 * service) or NotService. IsServiceAllowed tests that type against the _allowed flags.
 * EvaluateLicense reports an error and returns Invalid on a mismatch, while GetDisplayMode returns
 * Invalid without reporting. The allowed flags and service names are saved as the "allowed"
 * attribute and Service child elements.
 */
using System;
using System.IO;
using System.Reflection;
using System.Xml;
using App.Collections;
using LicenseAttributes;

namespace DeployLX.Licensing.v5
{
	[Serializable]
	internal class ServiceLimit : Limit
	{
		private StringCollection _serviceNames;

		private ServiceTypes _allowed;

		public ServiceLimit()
		{
			_serviceNames = new StringCollection();
			_serviceNames.SubscribeChanged(OnServiceNamesChanged);
		}

		private void OnServiceNamesChanged(object sender, CollectionChangedEventArgs e)
		{
			OnCollectionChanged(sender, "ServiceNames", e);
		}

		[System.Runtime.CompilerServices.SpecialName]
		public override string LimitName
		{
			get { return "Service"; }
		}

		[System.Runtime.CompilerServices.SpecialName]
		public override string AllowedTypesText()
		{
			return _allowed.ToString();
		}

		/// <summary>
		/// The process name comes from the entry assembly's file name, or from the first
		/// command-line argument when there is no entry assembly or its name is empty. Any
		/// exception while reading the arguments is swallowed.
		/// </summary>
		protected ServiceTypes GetServiceType(LicenseContext context)
		{
			if (_serviceNames.Count > 0)
			{
				Assembly entryAssembly = Assembly.GetEntryAssembly();
				string text = null;
				if (entryAssembly != null)
				{
					text = Path.GetFileNameWithoutExtension(entryAssembly.Location);
				}
				if (text == null || text.Length == 0)
				{
					try
					{
						text = Environment.GetCommandLineArgs()[0];
						// An empty first argument becomes null, so no service name can match it.
						text = ((text == null || text.Length != 0) ? Path.GetFileNameWithoutExtension(text) : null);
					}
					catch
					{
					}
				}
				if (text != null)
				{
					foreach (string item in _serviceNames)
					{
						if (string.Compare(item, text, true) == 0)
						{
							return ServiceTypes.Custom;
						}
						// Matching ignores case, and a listed name may carry ".exe". For example,
						// "MyApp.exe" (length 9) matches process name "myapp" because 9 - 4 = 5
						// and the first five characters are equal.
						if (item.Length > 4 && item.Length - 4 == text.Length && string.Compare(item, item.Length - 4, ".exe", 0, 4, true) == 0 && string.Compare(item, 0, text, 0, text.Length, true) == 0)
						{
							return ServiceTypes.Custom;
						}
					}
				}
			}
			if (context.IsRunningAsService())
			{
				return ServiceTypes.NTService;
			}
			return ServiceTypes.NotService;
		}

		protected bool IsServiceAllowed(LicenseContext context, bool reportError)
		{
			// The process type only needs to share one flag with _allowed.
			if ((GetServiceType(context) & _allowed) != 0)
			{
				return true;
			}
			if (reportError)
			{
				// Allowing exactly NotService gives "cannot use on a service". If NotService is
				// not among the allowed flags, the error lists the allowed types. Any other
				// combination gives a mismatch error.
				if (_allowed == ServiceTypes.NotService)
				{
					context.ReportError("E_CannotUseOnServerOrService", this);
				}
				else if ((_allowed & ServiceTypes.NotService) == 0)
				{
					context.ReportError("E_MustUseOnServerOrService", this, Toolbox.FormatEnumValue(_allowed, null));
				}
				else
				{
					context.ReportError("E_ServerOrServiceMismatch", this);
				}
			}
			return false;
		}

		public override ValidationResult EvaluateLicense(LicenseContext context)
		{
			if (IsServiceAllowed(context, reportError: true))
			{
				return base.EvaluateLicense(context);
			}
			return ValidationResult.Invalid;
		}

		public override DisplayMode GetDisplayMode(LicenseContext context)
		{
			if (!IsServiceAllowed(context, reportError: false))
			{
				return DisplayMode.Invalid;
			}
			return base.GetDisplayMode(context);
		}

		protected override bool WriteXmlContent(XmlWriter writer, LicenseFormat format)
		{
			// The attribute is written only when nonzero. A missing attribute reads back as
			// NotSet.
			if (_allowed != 0)
			{
				writer.WriteAttributeString("allowed", ((int)_allowed).ToString());
			}
			_serviceNames.WriteXml(writer, null, "Service", "name");
			return true;
		}

		protected override bool ReadXmlContent(XmlReader reader)
		{
			_serviceNames.ClearWithoutEvents();
			string attribute = reader.GetAttribute("allowed");
			if (attribute != null)
			{
				_allowed = (ServiceTypes)Toolbox.ParseInt(attribute);
			}
			else
			{
				_allowed = ServiceTypes.NotSet;
			}
			if (reader.IsEmptyElement)
			{
				reader.Read();
				return true;
			}
			reader.Read();
			// Service elements are read into the name list and Limit elements as child limits, and
			// any other element is skipped. The first non-start node ends the loop after being
			// read past.
			while (!reader.EOF)
			{
				if (reader.IsStartElement())
				{
					string name = reader.Name;
					if (!(name == "Service"))
					{
						if (!(name == "Limit"))
						{
							reader.Skip();
							continue;
						}
						if (ReadChildLimit(reader))
						{
							continue;
						}
						return false;
					}
					if (!_serviceNames.ReadXml(reader, null, "Service", "name", false))
					{
						return false;
					}
				}
				else
				{
					reader.Read();
					break;
				}
			}
			return true;
		}
	}
}
