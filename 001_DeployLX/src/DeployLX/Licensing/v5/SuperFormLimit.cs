using System;
using System.Collections;
using App.Collections;
using LicenseAttributes;
using LimitEvents;
using Localization;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A limit that shows the user a page of the licence wizard (SuperForm). IsFormNeeded tells
	/// whether its form is due: enabled, wanted by ShouldShowForm, and not already queued; ShowForm
	/// opens the wizard on the session with the page CreatePanel makes and returns the user's
	/// choice. A page registered under a panel name (GetPanelOverrides, name to a Control3 type
	/// whose constructor takes the limit) replaces the built-in one. Shown flags last the process
	/// run; persistent data outlives it.
	/// </summary>
	[Serializable]
	internal abstract class SuperFormLimit : Limit, ILicenseTarget
	{
		private static readonly Hashtable shown = Hashtable.Synchronized(new Hashtable());

		[NonSerialized] private Hashtable panelOverrides;

		/// <summary>
		/// Panel name to page type; a name it lacks gives null.
		/// </summary>
		public IDictionary GetPanelOverrides()
		{
			return this.panelOverrides ?? (this.panelOverrides = new PanelTable());
		}

		public IDictionary GetConfigControls() { return GetPanelOverrides(); }

		public IDictionary imethod_7() { return GetPanelOverrides(); }

		public virtual bool IsEnabledByDefault()
		{
			return true;
		}

		/// <summary>
		/// Whether the form is to be shown at all: by default, while it has not been shown this run.
		/// </summary>
		public virtual bool ShouldShow
		{
			get { return !WasShown(); }
		}

		protected virtual bool ShouldShowForm(LicenseContext context)
		{
			return ShouldShow;
		}

		/// <summary>
		/// The form waits to be shown: by default, it is queued on the session (Configure).
		/// </summary>
		protected virtual bool IsFormPending(LicenseContext context)
		{
			return context.IsFormQueued(this);
		}

		public bool IsFormNeeded(LicenseContext context)
		{
			return IsEnabledByDefault() && ShouldShowForm(context) && !IsFormPending(context);
		}

		public bool method_34(LicenseContext context) { return IsFormNeeded(context); }

		/// <summary>
		/// Configure mode: the form is to be shown and still waits for it.
		/// </summary>
		public bool IsDuringConfigure(LicenseContext context)
		{
			return ShouldShow && IsFormPending(context);
		}

		/// <summary>
		/// Queues the panel on the session, for LicenseContext.ProcessForms to show.
		/// </summary>
		public void Configure(LicenseContext context, string panelName)
		{
			context.QueueForm(this, panelName);
		}

		public bool WasShown()
		{
			return shown.ContainsKey(GetUniqueKey());
		}

		public bool imethod_5() { return WasShown(); }

		public void SetShown(bool value)
		{
			if (value) shown[GetUniqueKey()] = true;
			else shown.Remove(GetUniqueKey());
		}

		/// <summary>
		/// Opens the wizard on the session with the panel named panelName and waits for the user;
		/// returns the choice the wizard closed with, and marks the form shown.
		/// </summary>
		public ActivationChoice ShowForm(LicenseContext context, string panelName)
		{
			using (SuperForm form = new SuperForm(context))
			{
				SuperForm outer = context.form;
				context.form = form;
				try
				{
					form.ShowPage(CreatePanel(panelName, context), false);
					form.ShowDialog();
				}
				finally
				{
					context.form = outer;
				}
				SetShown(true);
				return form.LastResult;
			}
		}

		public ActivationChoice vmethod_20(LicenseContext context, string panelName) { return ShowForm(context, panelName); }

		internal Control3 GetPanel(string panelName, LicenseContext context)
		{
			return CreatePanel(panelName, context);
		}

		/// <summary>
		/// The page registered for panelName, or the licence agreement for EULA; other names are
		/// the subclasses' to make.
		/// </summary>
		protected virtual Control3 CreatePanel(string panelName, LicenseContext context)
		{
			Type type = GetPanelOverrides()[panelName] as Type;
			if (type != null) return (Control3)Activator.CreateInstance(type, this);
			if (panelName == "EULA") return new InfoPanel((string)GetLicense().GetLicenseAgreement(), null);
			throw new ArgumentException(Localizer.GetResString("E_UnknownPanel", panelName, DisplayName), "panelName");
		}

		/// <summary>
		/// A Hashtable that answers null for a null key.
		/// </summary>
		private sealed class PanelTable : Hashtable
		{
			public override object this[object key]
			{
				get { return key == null ? null : base[key]; }
				set { base[key] = value; }
			}
		}
	}
}
