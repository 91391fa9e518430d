/*
 * Beta limit whose Validate passes to the base form-limit checks while IsExpired returns true,
 * which it does for every usage state except Expired and MaybeExpired. Otherwise, during
 * configuration with forms allowed, it shows the DEFAULT panel and marks it shown, then reports a
 * failure. CreatePanel builds that panel as an info panel that either starts the update URL or
 * shows a message. The four attributes updateUrl, browseUpdate, shouldShowForm and message are
 * read from and written to the limit's XML.
 */
namespace DeployLX.Licensing.v5
{
    using System;
    using System.Xml;
    using App.Collections;
    using LicenseAttributes;
    using Localization;

    [Serializable]
    internal class BetaLimit : SuperFormLimit
    {
        /// <summary>
        /// Creates a new BetaLimit.
        /// </summary>
        public BetaLimit()
        {
        }

        public override string LimitName
        {
            get { return "Beta"; }
        }

        public override bool ShouldShow
        {
            // The field defaults to true, so the form counts as showable unless the configuration
            // clears it.
            get { return _shouldShowForm || base.ShouldShow; }
        }

        public override ValidationResult Validate(LicenseContext tracer)
        {
            if (this.IsExpired(tracer)) return base.Validate(tracer);

            if (this.IsDuringConfigure(tracer) && tracer.CanShowForm())
            {
                this.Configure(tracer, "DEFAULT");
                tracer.ProcessForms(true);
                // Setting _shown makes IsFormPending return false, so the form is not requested
                // again.
                _shown = true;
            }

            // A custom message wins and is reported as given; without it, E_BetaExpired is used,
            // or E_BetaExpiredUrl when an update URL is set, each at Low severity.
            if (_message != null) tracer.Report(_message, this, ErrorSeverity.Low);
            else if (_updateUrl == null) tracer.ReportError("E_BetaExpired", this, null, ErrorSeverity.Low);
            else tracer.ReportError("E_BetaExpiredUrl", this, null, ErrorSeverity.Low, _updateUrl);
            
            return ValidationResult.Invalid;
        }

        protected override bool IsFormPending(LicenseContext tracer)
        {
            return _shouldShowForm && !_shown;
        }

        protected override bool ReadConfiguration(XmlReader xmlReader)
        {
            // These flags are true only for the exact text "true", so a missing shouldShowForm
            // reads as false despite the field's true default; the writer emits it only when true,
            // which keeps the two consistent.
            _browseUpdate = xmlReader.GetAttribute("browseUpdate") == "true";
            _shouldShowForm = xmlReader.GetAttribute("shouldShowForm") == "true";
            _updateUrl = xmlReader.GetAttribute("updateUrl");
            _message = xmlReader.GetAttribute("message");
            // The attributes are read before the base configuration, and the child elements are
            // read last.
            if (!base.ReadConfiguration(xmlReader)) return false;

            return base.ReadXmlChildren(xmlReader);
        }

        protected override bool WriteConfiguration(XmlWriter writer, LicenseFormat buildMode)
        {
            Guard.AssertArgumentNotNull(writer, "writer");
            if (_updateUrl != null) writer.WriteAttributeString("updateUrl", _updateUrl);
            if (_browseUpdate) writer.WriteAttributeString("browseUpdate", "true");
            if (_shouldShowForm) writer.WriteAttributeString("shouldShowForm", "true");
            if (_message != null) writer.WriteAttributeString("message", _message);

            return base.WriteConfiguration(writer, buildMode);
        }

        protected override LicensePanel CreatePanel(string state, LicenseContext tracer)
        {
            // A configured control for the state takes precedence; the built-in panel is used only
            // for DEFAULT when none is configured.
            if (this.GetConfigControls()[state] == null)
            {
                if (state == "DEFAULT")
                {
                    // With browsing enabled and a URL set, the panel text is the string form of
                    // the web process created for that URL.
                    if (_browseUpdate && _updateUrl != null) return new InfoPanel(Toolbox.CreateWebProcess(_updateUrl, tracer).ToString(), null);
                    else
                    {
                        string message = _message;
                        // An empty custom message is treated like a missing one and replaced by
                        // the localized beta-expired text.
                        if (message == null || message.Length == 0)
                        {
                            if (_updateUrl == null) message = Localizer.GetMessage("E_BetaExpired");
                            else message = Localizer.GetMessage("E_BetaExpiredUrl", _updateUrl);
                        }
                        return new InfoPanel(message, Toolbox.CreateWebProcess(_updateUrl, tracer));
                    }
                }
            }

            return base.CreatePanel(state, tracer);
        }

        public bool IsExpired(LicenseContext tracer)
        {
            // Expired and MaybeExpired map to false, and every other state maps to true.
            switch (base.GetUsageState(tracer))
            {
                case DisplayMode.Expired:
                case DisplayMode.MaybeExpired:
                    return false;

                default: return true;
            }
        }

        private bool _shown = false;
        private string _updateUrl;
        private bool _browseUpdate;
        private string _message;
        private bool _shouldShowForm = true;
    }
}
