/*
 * Detects whether the process runs on a physical or virtual machine and exposes the result as one
 * of three states: "Unknown", "Physical" or "Virtual". ValidateState runs detection, stores the
 * state and then defers to the base class. Before the first validation, State reports "Unknown".
 */
using System;
using System.Collections.Generic;
using System.Xml;
using LicenseAttributes;

namespace DeployLX.Licensing.v5
{
  [Serializable]
  internal class VirtualMachineLimit : Limit
  {
    /// <summary>
    /// Static and filled once by the static constructor, so every instance returns the same list.
    /// </summary>
    private static readonly List<string> _validationStates = new List<string>();
    private string _state;

    static VirtualMachineLimit()
    {
      VirtualMachineLimit._validationStates.Add("Unknown");
      VirtualMachineLimit._validationStates.Add("Physical");
      VirtualMachineLimit._validationStates.Add("Virtual");
    }

    public override string DisplayName
    {
      get { return "Virtual Machine"; }
    }

    public override string State
    {
      get { return this._state ?? "Unknown"; }
    }

    public override IList<string> ValidStates
    {
      get { return VirtualMachineLimit._validationStates; }
    }

    /// <summary>
    /// Unknown and Error detector levels give null. Any other level gives true when it ranks above
    /// Physical in the enum, so Physical itself gives false. Subclasses can override this to supply
    /// their own detection.
    /// </summary>
    protected virtual bool? DetectVirtualMachine(LicenseContext context)
    {
      VirtualMachineLevel level = (VirtualMachineLevel) VirtualMachineDetector.smethod_0();
      switch (level)
      {
        case VirtualMachineLevel.Unknown:
        case VirtualMachineLevel.Error:
          return new bool?();
        default:
          return new bool?(level > VirtualMachineLevel.Physical);
      }
    }

    public override ValidationResult ValidateState(LicenseContext context)
    {
      // The state is stored before the base call, so State already reflects this detection while
      // base.ValidateState runs.
      bool? nullable = this.DetectVirtualMachine(context);
      if (!nullable.HasValue)
        this._state = "Unknown";
      else
        this._state = nullable.Value ? "Virtual" : "Physical";
      return base.ValidateState(context);
    }

    /// <summary>
    /// Writes no attributes. For the const_1 format it calls method_29 with
    /// SecureLicense.version_2, and it always returns true.
    /// </summary>
    protected override bool WriteSettings(XmlWriter writer, LicenseFormat format)
    {
      if (format == LicenseFormat.const_1)
        this.method_29(SecureLicense.version_2);
      return true;
    }

    protected override bool ReadSettings(XmlReader reader)
    {
      return this.method_22(reader);
    }
  }
}
