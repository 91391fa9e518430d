/*
 * Checks the version of the assembly obtained from the context against a configured inclusive
 * range of minimum and maximum Version values. By default it uses the assembly name version; with
 * checkFileVersion it uses the value from AssemblyVersionReader. The bounds and the flag
 * round-trip through XML attributes.
 */
using System;
using System.Xml;
using LicenseAttributes;

namespace DeployLX.Licensing.v5
{
  [Serializable]
  internal class VersionLimit : Limit
  {
    private Version _minimum = new Version(0, 0);
    private Version _maximum = new Version(0, 0);
    private bool _checkFileVersion;

    public override string DisplayName
    {
      get { return "Version"; }
    }

    public override ValidationResult ValidateVersion(LicenseContext context)
    {
      Guard.smethod_1(context, "context");
      Version version1;
      Version version2;
      // Reversed bounds are accepted: minimum 2.0 and maximum 1.0 still give the range 1.0 to 2.0,
      // and 1.5 passes.
      if (this._maximum < this._minimum)
      {
        version1 = this._maximum;
        version2 = this._minimum;
      }
      else
      {
        version1 = this._minimum;
        version2 = this._maximum;
      }
      Version version3;
      if (this._checkFileVersion)
        version3 = AssemblyVersionReader.smethod_5(context.method_19().Assembly).method_7();
      else
        version3 = context.method_19().Assembly.GetName().Version;
      if (version3 >= version1 && version3 <= version2)
        return base.ValidateVersion(context);
      // Equal bounds produce the single-version error. The arguments passed to both errors are the
      // fields as configured, not the reordered bounds.
      if (version1.CompareTo(version2) == 0)
        return context.method_51("E_VersionMismatch", null, null, ErrorSeverity.Normal, this._maximum);
      return context.method_51("E_VersionMismatchRange", null, null, ErrorSeverity.Normal, this._minimum, this._maximum);
    }

    /// <summary>
    /// Returns false when neither bound is present. A bound that is absent becomes null, and a
    /// malformed value makes the Version constructor throw.
    /// </summary>
    protected override bool ReadSettings(XmlReader reader)
    {
      string attribute1 = reader.GetAttribute("minimum");
      string attribute2 = reader.GetAttribute("maximum");
      this._checkFileVersion = reader.GetAttribute("checkFileVersion") == "true";
      if (attribute1 == null && attribute2 == null)
        return false;
      if (attribute1 != null)
        this._minimum = new Version(attribute1);
      else
        this._minimum = null;
      if (attribute2 != null)
        this._maximum = new Version(attribute2);
      else
        this._maximum = null;
      return this.method_22(reader);
    }

    protected override bool WriteSettings(XmlWriter writer, LicenseFormat format)
    {
      // Nothing is written without at least one bound, which mirrors the failure case in
      // ReadSettings.
      if (this._minimum == (Version) null && this._maximum == (Version) null)
        return false;
      if (this._maximum != (Version) null)
        writer.WriteAttributeString("maximum", this._maximum.ToString());
      if (this._minimum != (Version) null)
        writer.WriteAttributeString("minimum", this._minimum.ToString());
      if (this._checkFileVersion)
        writer.WriteAttributeString("checkFileVersion", "true");
      return true;
    }
  }
}
