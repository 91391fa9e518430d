/*
 * Valid only in a host process, as decided by IsHostProcess; elsewhere it reports E_DesigntimeOnly
 * and gives Expired as its usage state.
 */
namespace DeployLX.Licensing.v5
{
    using System;
    using LicenseAttributes;

    [Serializable]
    internal class DesigntimeLimit : DesigntimeOrRuntimeLimit
    {
        /// <summary>
        /// Creates a new DesigntimeLimit.
        /// </summary>
        public DesigntimeLimit() { }

        /// <summary>
        /// The name of the limit.
        /// </summary>
        public override string LimitName
        {
            get { return "Designtime"; }
        }

        public override ValidationResult Validate(LicenseContext tracer)
        {
            // Inside a host process the base checks decide, and everywhere else the limit fails at
            // Low severity.
            return this.IsHostProcess(tracer) ? base.Validate(tracer) : tracer.ReportError("E_DesigntimeOnly", this, null, ErrorSeverity.Low);
        }

        public override DisplayMode GetUsageState(LicenseContext tracer)
        {
            if (!this.IsHostProcess(tracer)) return DisplayMode.Expired;
            return base.GetUsageState(tracer);
        }
    }
}
