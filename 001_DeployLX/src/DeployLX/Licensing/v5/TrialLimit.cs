/*
 * Implements a trial limit that decides whether the trial form appears and whether validation
 * passes while the trial is running. Settings are read from and written to XML attributes, and
 * each attribute is written only when it differs from the default that ReadSettings assumes.
 * ValidateTrial, ShouldShowForm and CreatePanel all depend on IsTrialActive, which reads the base
 * class's form state. ValidateTrial also stores a persistent "ShownOnce" flag that ShouldShowForm
 * later reads for the FirstTimeAndExpires option.
 */
using System.Xml;
using LicenseAttributes;
using LimitEvents;
using App.Collections;

namespace DeployLX.Licensing.v5
{
  internal class TrialLimit : SuperFormLimit, IProductSource
  {
    /// <summary>
    /// These field defaults match the values ReadSettings assigns when the attributes are absent.
    /// </summary>
    private ShowFormOption showFormOption = ShowFormOption.Always;
    private bool showOnce = true;
    private bool dontShowIfFormAlreadyShown = true;
    private bool showRegisterIfAvailable = true;
    private string terms;
    private string purchaseUrl;
    private string infoResource;
    private string bitmapResource;
    private string logoResource;
    private int continueDelay;
    private bool hideExtendButton;

    public string BitmapResource
    {
      get { return this.bitmapResource; }
    }

    public int ContinueDelay
    {
      get { return this.continueDelay; }
    }

    public bool HideExtendButton
    {
      get { return this.hideExtendButton; }
    }

    public string InfoResource
    {
      get { return this.infoResource; }
    }

    public override bool IsTrialPeriod
    {
      get { return true; }
    }

    public string LogoResource
    {
      get { return this.logoResource; }
    }

    public override string DisplayName
    {
      get { return "Trial"; }
    }

    public string PurchaseUrl
    {
      get { return this.purchaseUrl; }
    }

    /// <summary>
    /// Satisfies IProductSource by returning the purchase URL as the product URL.
    /// </summary>
    public string GetProductUrl() { return this.PurchaseUrl; }

    public string Terms
    {
      get { return this.terms; }
    }

    public bool ShowRegisterIfAvailable
    {
      get { return this.showRegisterIfAvailable; }
    }

    /// <summary>
    /// Runs an interactive step only when method_34 and context.method_6 both return true, and maps
    /// the ActivationChoice from the "DEFAULT" panel. Other choices, or skipping the step, fall
    /// through to the expiry check.
    /// </summary>
    public override ValidationResult ValidateTrial(LicenseContext context)
    {
      try
      {
        if (this.method_34(context) && context.method_6())
        {
          switch (this.vmethod_20(context, "DEFAULT"))
          {
            case ActivationChoice.const_1:
              context.method_11(true);
              return base.ValidateTrial(context);
            // Returns const_2 without running base validation or the expiry check.
            case ActivationChoice.const_5:
              return ValidationResult.const_2;
            case ActivationChoice.const_2:
            case ActivationChoice.const_6:
              context.method_11(true);
              return context.method_52("E_DidNotAcceptTrial", this);
          }
        }
        // An expired trial records E_TrialExpired on the context and fails with const_0 instead of
        // reaching base.ValidateTrial.
        if (!this.IsTrialActive(context))
        {
          context.method_52("E_TrialExpired", this);
          return ValidationResult.const_0;
        }
        return base.ValidateTrial(context);
      }
      finally
      {
        if (this.imethod_5())
          this.method_27("ShownOnce", (object) true, PersistentDataLocationType.SharedOrUser);
      }
    }

    /// <summary>
    /// Maps showFormOption to a display mode. Never defers to base, and Always forces const_2.
    /// Otherwise the base state is used, except that AfterExpires forces const_2 when the base
    /// state is not const_3 and BeforeExpires forces const_2 when it is const_3.
    /// FirstTimeAndExpires always returns the base state.
    /// </summary>
    public override DisplayMode GetShowFormState(LicenseContext context)
    {
      switch (this.showFormOption)
      {
        case ShowFormOption.Never:
          return base.GetShowFormState(context);
        case ShowFormOption.Always:
          return DisplayMode.const_2;
        default:
          DisplayMode a = base.GetShowFormState(context);
          if (a != DisplayMode.const_3)
          {
            if (this.showFormOption == ShowFormOption.AfterExpires)
              return DisplayMode.const_2;
            return a;
          }
          if (this.showFormOption == ShowFormOption.BeforeExpires)
            return DisplayMode.const_2;
          return a;
      }
    }

    /// <summary>
    /// Reads base.GetShowFormState rather than the override, so options such as Always (which
    /// returns const_2) do not make the trial look expired. The trial is active unless the base
    /// state is const_1 or const_2.
    /// </summary>
    public bool IsTrialActive(LicenseContext context)
    {
      DisplayMode a = base.GetShowFormState(context);
      if (a != DisplayMode.const_1 && a != DisplayMode.const_2)
        return true;
      return false;
    }

    protected override bool ShouldShowForm(LicenseContext context)
    {
      if (this.showFormOption == ShowFormOption.Never)
        return false;
      // When the context reports that a form was already shown, it is flagged through method_11
      // and this form is suppressed.
      if (this.dontShowIfFormAlreadyShown && context.method_12())
      {
        context.method_11(true);
        return false;
      }
      switch (this.showFormOption)
      {
        case ShowFormOption.Always:
          // Always with showOnce shows every time; otherwise the form shows only while imethod_5
          // is false.
          if (!this.showOnce)
            return true;
          return !this.imethod_5();
        case ShowFormOption.FirstTimeAndExpires:
          // The first time, the "ShownOnce" value is missing and defaults to false, so the form
          // shows. After that, control falls through to the expiry rules.
          if (!(bool) this.method_24("ShownOnce", (object) false, PersistentDataLocationType.SharedOrUser))
            return true;
          break;
      }
      // Example: with FirstTimeAndExpires, ShownOnce already set and the trial expired, the result
      // is true; the same case with an active trial gives false. BeforeExpires shows only while
      // the trial is active.
      if (!this.IsTrialActive(context))
      {
        if (this.showFormOption != ShowFormOption.AfterExpires)
          return this.showFormOption == ShowFormOption.FirstTimeAndExpires;
        return true;
      }
      return this.showFormOption == ShowFormOption.BeforeExpires;
    }

    /// <summary>
    /// Every field is reassigned, either to the attribute value or to a default, so no value from
    /// an earlier read survives. Base settings are read after these, and method_22 runs only if the
    /// base read succeeds.
    /// </summary>
    protected override bool ReadSettings(XmlReader reader)
    {
      this.terms = reader.GetAttribute("terms");
      this.purchaseUrl = reader.GetAttribute("purchaseUrl");
      this.infoResource = reader.GetAttribute("infoResource");
      this.bitmapResource = reader.GetAttribute("bitmapResource");
      this.logoResource = reader.GetAttribute("logoResource");
      string attribute1;
      // The option is stored as an integer, which WriteSettings emits and Toolbox.smethod_33
      // converts back.
      if ((attribute1 = reader.GetAttribute("shouldShowForm")) != null)
        this.showFormOption = (ShowFormOption) Toolbox.smethod_33(attribute1);
      else
        this.showFormOption = ShowFormOption.Always;
      // The comparisons are exact and case-sensitive: only "false" clears these flags, and only
      // "true" sets hideExtendButton, so "False" leaves showOnce true.
      this.showOnce = reader.GetAttribute("showOnce") != "false";
      this.hideExtendButton = reader.GetAttribute("hideExtendButton") == "true";
      this.dontShowIfFormAlreadyShown = reader.GetAttribute("dontShowIfFormAlreadyShown") != "false";
      this.showRegisterIfAvailable = reader.GetAttribute("showRegisterIfAvailable") != "false";
      string attribute2;
      if ((attribute2 = reader.GetAttribute("continueDelay")) != null)
        this.continueDelay = Toolbox.smethod_33(attribute2);
      else
        this.continueDelay = 0;
      if (!base.ReadSettings(reader))
        return false;
      return this.method_22(reader);
    }

    protected override bool WriteSettings(XmlWriter writer, LicenseFormat format)
    {
      if (this.terms != null)
        writer.WriteAttributeString("terms", this.terms);
      if (this.showFormOption != ShowFormOption.Always)
        writer.WriteAttributeString("shouldShowForm", ((int) this.showFormOption).ToString());
      if (this.hideExtendButton)
        writer.WriteAttributeString("hideExtendButton", "true");
      if (!this.showOnce)
        writer.WriteAttributeString("showOnce", "false");
      if (this.purchaseUrl != null)
        writer.WriteAttributeString("purchaseUrl", this.purchaseUrl);
      if (this.infoResource != null)
        writer.WriteAttributeString("infoResource", this.infoResource);
      if (this.bitmapResource != null)
        writer.WriteAttributeString("bitmapResource", this.bitmapResource);
      if (this.logoResource != null)
        writer.WriteAttributeString("logoResource", this.logoResource);
      if (!this.showRegisterIfAvailable)
        writer.WriteAttributeString("showRegisterIfAvailable", "false");
      if (this.continueDelay != 0)
        writer.WriteAttributeString("continueDelay", this.continueDelay.ToString());
      if (!this.dontShowIfFormAlreadyShown)
        writer.WriteAttributeString("dontShowIfFormAlreadyShown", "false");
      // Writes this limit's attributes first and then lets the base class add its own.
      return base.WriteSettings(writer, format);
    }

    /// <summary>
    /// Builds a built-in panel only when imethod_7 has nothing registered under panelId. "EXTEND"
    /// gets an extension panel that is told whether the trial has expired, and "DEFAULT" or a null
    /// id gets the trial panel. Any other case goes to the base class.
    /// </summary>
    protected override Control3 CreatePanel(string panelId, LicenseContext context)
    {
      if (this.imethod_7()[panelId] == null)
      {
        if (panelId == "EXTEND")
          return new ExtensionPanel(!this.IsTrialActive(context), this.method_9().method_12(typeof (IExtendableLimit), true));
        if (panelId == "DEFAULT" || panelId == null)
          return new TrialPanel(this);
      }
      return base.CreatePanel(panelId, context);
    }
  }
}
