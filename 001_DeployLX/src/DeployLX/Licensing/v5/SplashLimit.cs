/*
 * Shows a splash form during license evaluation and records that it was shown. ShouldShowForm
 * hides it after it has been shown when showOnce (the default) or showFirstTimeOnly is set. With
 * showFirstTimeOnly it is also hidden once a persistent "SHOWN" flag exists, which EvaluateLicense
 * stores after a successful showing. A form result of Retry becomes Retry, and any other
 * non-Success result becomes Invalid. The settings are saved as XML attributes, followed by child
 * limits.
 */
using System;
using System.Xml;
using LicenseAttributes;
using LimitEvents;

namespace DeployLX.Licensing.v5
{
	[Serializable]
	internal class SplashLimit : SuperFormLimit
	{
		/// <summary>
		/// Defaults to true and is written to XML only when false.
		/// </summary>
		private bool _showOnce = true;

		private bool _showFirstTimeOnly;

		private string _splashResource;

		/// <summary>
		/// Zero when the attribute is absent, and written only when greater than zero.
		/// </summary>
		private int _continueDelay;

		public SplashLimit()
		{
		}

		[System.Runtime.CompilerServices.SpecialName]
		public string GetSplashResource()
		{
			return _splashResource;
		}

		[System.Runtime.CompilerServices.SpecialName]
		public int GetContinueDelay()
		{
			return _continueDelay;
		}

		[System.Runtime.CompilerServices.SpecialName]
		public override string LimitName
		{
			get { return "Splash"; }
		}

		[System.Runtime.CompilerServices.SpecialName]
		public override bool IsEnabledByDefault()
		{
			return true;
		}

		public override ValidationResult EvaluateLicense(LicenseContext context)
		{
			if (IsFormNeeded(context) && context.CanShowForms())
			{
				ActivationChoice choice = ShowForm(context, "DEFAULT");
				if (choice != ActivationChoice.Success)
				{
					if (choice == ActivationChoice.Retry)
					{
						return ValidationResult.Retry;
					}
					return ValidationResult.Invalid;
				}
				if (_showFirstTimeOnly)
				{
					// Stored in shared-or-user persistent data so that later runs see the flag,
					// not only this session.
					SetPersistentData("SHOWN", true, PersistentDataLocationType.SharedOrUser);
				}
			}
			return base.EvaluateLicense(context);
		}

		protected override bool ShouldShowForm(LicenseContext context)
		{
			if (WasShown() && (_showOnce || _showFirstTimeOnly))
			{
				return false;
			}
			// A missing flag defaults to false, so the first run still shows the form.
			if (_showFirstTimeOnly && (bool)GetPersistentData("SHOWN", false, PersistentDataLocationType.SharedOrUser))
			{
				return false;
			}
			return true;
		}

		public override DisplayMode GetDisplayMode(LicenseContext context)
		{
			if (IsFormNeeded(context))
			{
				return DisplayMode.ShowForm;
			}
			return base.GetDisplayMode(context);
		}

		protected override bool ReadXmlContent(XmlReader reader)
		{
			_splashResource = reader.GetAttribute("splashResource");
			string attribute = reader.GetAttribute("continueDelay");
			if (attribute != null)
			{
				_continueDelay = Toolbox.ParseInt(attribute);
			}
			else
			{
				_continueDelay = 0;
			}
			// showOnce is true unless the attribute is exactly "false".
			_showOnce = reader.GetAttribute("showOnce") != "false";
			_showFirstTimeOnly = reader.GetAttribute("showFirstTimeOnly") == "true";
			if (!base.ReadXmlContent(reader))
			{
				return false;
			}
			// Child limits are read only after the base content has loaded.
			return ReadChildLimits(reader);
		}

		protected override bool WriteXmlContent(XmlWriter writer, LicenseFormat format)
		{
			if (_splashResource != null)
			{
				writer.WriteAttributeString("splashResource", _splashResource);
			}
			if (_continueDelay > 0)
			{
				writer.WriteAttributeString("continueDelay", _continueDelay.ToString());
			}
			if (!_showOnce)
			{
				writer.WriteAttributeString("showOnce", "false");
			}
			if (_showFirstTimeOnly)
			{
				writer.WriteAttributeString("showFirstTimeOnly", "true");
			}
			return base.WriteXmlContent(writer, format);
		}

		protected override App.Collections.Control3 CreatePanel(string panelName, LicenseContext context)
		{
			// Only the DEFAULT or null name without an override gets the splash panel. Every other
			// case goes to the base class.
			if (GetPanelOverrides()[panelName] == null && (panelName == "DEFAULT" || panelName == null))
			{
				return new SplashPanel(this);
			}
			return base.CreatePanel(panelName, context);
		}
	}
}
