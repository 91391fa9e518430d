/*
 * Base for limits whose check can be postponed to a later delayed validation pass. When
 * delayValidation is set and the current request is not the delayed one, Validate succeeds as long
 * as listeners exist or the code runs at design time, and ValidateOnce registers the limit with
 * the context through AddDelayedLimit. When the delayed pass arrives, or when no delay is
 * configured, ValidateChain runs ValidateDelayed, then the base Validate, then ValidateDeferred,
 * then the base ValidateOnce, and stops at the first failure. A context state entry keyed "<unique
 * key>.Validated" makes the once-per-validation work run a single time.
 */
namespace DeployLX.Licensing.v5
{
    using System;
    using System.Xml;
    using LicenseAttributes;

    [Serializable]
    internal abstract class DelayedLimit : Limit
    {
        /// <summary>
        /// Gets the delay validation flag.
        /// </summary>
        /// <returns>The delay validation flag.</returns>
        public bool DelayValidation { get { return _delayValidation; } }


        protected override bool WriteConfiguration(XmlWriter xmlWriter, LicenseFormat buildMode)
        {
            // Each flag is written only when true, which matches the reader treating a missing
            // attribute as false.
            if (_delayValidation) xmlWriter.WriteAttributeString("delayValidation", "true");
            if (_skipDelayedIfPending) xmlWriter.WriteAttributeString("skipDelayedIfPending", "true");
            return true;
        }

        protected override bool ReadConfiguration(XmlReader xmlReader)
        {
            _delayValidation = xmlReader.GetAttribute("delayValidation") == "true";
            _skipDelayedIfPending = xmlReader.GetAttribute("skipDelayedIfPending") == "true";
            return true;
        }

        /// <summary>
        /// Verifies this limit.
        /// </summary>
        public override ValidationResult Validate(LicenseContext tracer)
        {
            if (_delayValidation && !tracer.GetValidationRequest().IsDelayedValidation())
            {
                // Outside design time, a delayed limit with no listeners reports
                // E_DelayedWithoutListeners instead of passing.
                if (!EventBroker.IsDesigntimeContext() && (this.GetListeners() == null || this.GetListeners().Count == 0))
                    return tracer.Report("E_DelayedWithoutListeners", this);
                else
                    return ValidationResult.Valid;
            }
            else
            {
                return this.ValidateChain(tracer);
            }
        }

        internal ValidationResult ValidateChain(LicenseContext tracer)
        {
            // The marker is set before the checks, so calls to this class's ValidateOnce in the
            // same context return Valid instead of repeating the work.
            tracer.GetState()[this.GetUniqueKey() + ".Validated"] = new object();

            ValidationResult error = this.ValidateDelayed(tracer);
            if (error != ValidationResult.Valid)
            {
                // Each failure calls ClearValidated on the context before returning the error.
                tracer.ClearValidated();
                return error;
            }

            error = base.Validate(tracer);
            if (error != ValidationResult.Valid)
            {
                tracer.ClearValidated();
                return error;
            }

            error = this.ValidateDeferred(tracer);
            if (error != ValidationResult.Valid)
            {
                tracer.ClearValidated();
                return error;
            }

            // The call goes to Limit's ValidateOnce rather than this override, so the marker set
            // above does not short-circuit it.
            return base.ValidateOnce(tracer);
        }

        /// <summary>
        /// Verifies this limit once per validation.
        /// </summary>
        public override ValidationResult ValidateOnce(LicenseContext tracer)
        {
            // Only the first call per context does any work; later calls return Valid.
            if (tracer.GetState()[this.GetUniqueKey() + ".Validated"] == null)
            {
                tracer.GetState()[this.GetUniqueKey() + ".Validated"] = new object();

                if (_delayValidation && !tracer.GetValidationRequest().IsDelayedValidation())
                {
                    // With skipDelayedIfPending set and pending requests present, the limit passes
                    // without being queued for the delayed pass.
                    if (_skipDelayedIfPending && GetLicense().PendingRequests != null && GetLicense().PendingRequests.Count > 0)
                        return ValidationResult.Valid;
                    tracer.AddDelayedLimit(this);
                    return ValidationResult.Valid;
                }
                else
                {
                    // On this path ValidateDelayed is not run; only the deferred part and the base
                    // once-only checks run.
                    ValidationResult error = this.ValidateDeferred(tracer);
                    if (error != ValidationResult.Valid) return error;
                    return base.ValidateOnce(tracer);
                }
            }
            else return ValidationResult.Valid;
        }

        /// <summary>
        /// Verifies the deferred part of this limit.
        /// </summary>
        /// <param name="tracer">The tracer.</param>
        protected virtual ValidationResult ValidateDeferred(LicenseContext tracer)
        {
            return ValidationResult.Valid;
        }

        /// <summary>
        /// Subclasses supply the delayed check, which runs first in ValidateChain.
        /// </summary>
        protected internal abstract ValidationResult ValidateDelayed(LicenseContext tracer);

        protected DelayedLimit() { }

        private bool _delayValidation = false;
        private bool _skipDelayedIfPending = false;
    }
}
