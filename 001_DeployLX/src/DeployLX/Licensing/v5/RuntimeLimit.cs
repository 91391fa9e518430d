/*
 * Inverse of DesigntimeLimit: in a host process, as decided by IsHostProcess, it reports
 * E_RuntimeOnly and gives Expired as its usage state; otherwise the base class decides.
 */
namespace DeployLX.Licensing.v5
{
    using System;
    using LicenseAttributes;

    [Serializable]
    internal class RuntimeLimit : DesigntimeOrRuntimeLimit
    {
        /// <summary>
        /// The name of the limit.
        /// </summary>
        public override string LimitName
        {
            get { return "Runtime"; }
        }

        public override ValidationResult Validate(LicenseContext tracer)
        {
            // The limit fails at Low severity inside a host and defers to the base checks
            // everywhere else.
            return this.IsHostProcess(tracer) ? tracer.ReportError("E_RuntimeOnly", this, null, ErrorSeverity.Low) : base.Validate(tracer);
        }

        public override DisplayMode GetUsageState(LicenseContext tracer)
        {
            if (this.IsHostProcess(tracer)) return DisplayMode.Expired;
            return base.GetUsageState(tracer);
        }
    }
}
