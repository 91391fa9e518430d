/*
 * Caps how many processes can hold this license at once by using a named, system-wide semaphore
 * whose initial and maximum count are both the allowed instance count. Validate calls
 * AcquireCookie, which opens or creates the semaphore and takes one slot without waiting, and only
 * then runs the base checks. Names this instance acquired are kept in its own cookie list, while
 * the semaphores sit in a static dictionary shared by every instance in the process. Dispose
 * releases the slots for this instance's names, and the process-exit handler releases every
 * semaphore left in the dictionary.
 */
namespace DeployLX.Licensing.v5
{
    using System;
    using System.Collections.Generic;
    using System.Threading;
    using System.Security.AccessControl;
    using System.Xml;
    using System.Security.Principal;
    using LicenseAttributes;

    [Serializable]
    internal class ApplicationLimit : Limit
    {
        public ApplicationLimit()
        {
            // Each constructed instance subscribes, so the handler can run several times at exit;
            // only the first run finds entries, because it clears the shared dictionary.
            AppDomain.CurrentDomain.ProcessExit += new EventHandler(CurrentDomain_ProcessExit);
        }

        void CurrentDomain_ProcessExit(object sender, EventArgs e)
        {
            LicenseContext.Info("Process exiting, releasing semaphores.");
            // The dictionary is static, so this releases one slot for every name acquired by any
            // instance in the process, not only this one.
            foreach (Semaphore semaphore in _semaphores.Values)
            {
                LicenseContext.Info("Releasing Semaphore: {0}", semaphore.SafeWaitHandle);
                semaphore.Release();
            }
            // Clearing empties the dictionary, so handler runs from other instances' subscriptions
            // release nothing more.
            _semaphores.Clear();
        }

        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing)
                {
                    LicenseContext.Info("Disposing");
                    // Only names in this instance's own list are released, and each is removed
                    // from the shared dictionary so the exit handler does not release it a second
                    // time.
                    foreach (string cookie in _cookies)
                    {
                        Semaphore semaphore;
                        if (_semaphores.TryGetValue(cookie, out semaphore))
                        {
                            LicenseContext.Info("Releasing Semaphore: {0}: {1}", cookie, semaphore.SafeWaitHandle);
                            semaphore.Release();
                            _semaphores.Remove(cookie);
                        }
                    }
                }
            }
            finally
            {
                // The finally block makes the base disposal run even when a Release call throws.
                base.Dispose(disposing);
            }
        }

        public override string LimitName
        {
            get { return "Application"; }
        }

        public virtual int AllowedInstances
        {
            get { return _allowedInstances; }
        }

        public override string GetValueText()
        {
            return this.AllowedInstances.ToString();
        }

        public override ValidationResult Validate(LicenseContext tracer)
        {
            // Strict mode makes a full semaphore report E_TooManyApplications; the base checks run
            // only once a slot is held.
            if (this.AcquireCookie(tracer, true)) return base.Validate(tracer);
            return ValidationResult.Invalid;
        }

        protected bool AcquireCookie(LicenseContext tracer, bool strict)
        {
            // The name is built once and cached; the "Global\" prefix places it in the
            // machine-wide kernel namespace, so processes in every session count against the same
            // semaphore, e.g. "Global\P.K.C" for product P, key K and component C.
            if (_baseCookie == null) _baseCookie = String.Format("Global\\{0}.{1}.{2}", GetLicense().GetProductId(), this.GetUniqueKey(), GetLicense().GetComponentId());

            string cookie = _baseCookie;
            LicenseContext.Info("Using key {0}", SecureLicense.SafeString(cookie));
            Semaphore semaphore;
            if (!_semaphores.TryGetValue(cookie, out semaphore))
            {
                LicenseContext.Info("Semaphore not located yet. Creating or opening new one.");
                try
                {
                    // A WaitHandleCannotBeOpenedException means no semaphore of that name exists
                    // yet; it leaves semaphore null so the creation branch below runs.
                    semaphore = Semaphore.OpenExisting(cookie, SemaphoreRights.Modify | SemaphoreRights.Synchronize);
                    LicenseContext.Info("Opened an existing semaphore.");
                }
                catch (WaitHandleCannotBeOpenedException) { }
                catch (UnauthorizedAccessException ex)
                {
                    tracer.ReportError("E_CouldNotCreateApplicationMonitor", this, ex, ErrorSeverity.High);
                    return false;
                }
                catch (Exception ex)
                {
                    tracer.ReportError("E_CouldNotCreateApplicationMonitor", this, ex, ErrorSeverity.High);
                    return false;
                }

                if (semaphore == null)
                {
                    try
                    {
                        LicenseContext.Info("Creating a new semaphore.");
                        SemaphoreSecurity security = new SemaphoreSecurity();
                        SecurityIdentifier id = new SecurityIdentifier(WellKnownSidType.WorldSid, null);
                        // The World SID gets the same Modify and Synchronize rights that
                        // OpenExisting requests, so processes running under other accounts can
                        // open it.
                        security.SetAccessRule(new SemaphoreAccessRule(id, SemaphoreRights.Modify | SemaphoreRights.Synchronize, AccessControlType.Allow));
                        bool createdNew;
                        // Both counts equal AllowedInstances, so with 2 the first two processes
                        // get slots and the third fails WaitOne(0). If another process created the
                        // name first, this constructor opens that semaphore instead.
                        semaphore = new Semaphore(this.AllowedInstances, this.AllowedInstances, cookie, out createdNew, security);
                    }
                    catch (Exception ex)
                    {
                        tracer.ReportError("E_CouldNotCreateApplicationMonitor", this, ex, ErrorSeverity.High);
                        return false;
                    }
                }
            }
            else
            {
                LicenseContext.Info("Semaphore already located.");
            }

            // A name already in the list means this instance holds a slot, so repeated validations
            // do not consume another one.
            if (!_cookies.Contains(cookie))
            {
                LicenseContext.Info("Checking sempahore count.");
                // A zero timeout tests the count without blocking and returns false when all slots
                // are taken.
                if (semaphore.WaitOne(0, false))
                {
                    LicenseContext.Info("Got cookie.");
                    _cookies.Add(cookie);
                    _semaphores[cookie] = semaphore;
                }
                else
                {
                    // In non-strict mode a full semaphore fails silently, without a report.
                    if (strict) tracer.Report("E_TooManyApplications", this);
                    return false;
                }
            }
            else
            {
                LicenseContext.Info("Already got cookie for semaphore.");
            }
   
            return true;
        }

        protected override bool ReadConfiguration(XmlReader xmlReader)
        {
            string s = xmlReader.GetAttribute("allowedInstances");
            // A missing attribute means one instance; any other value goes through
            // Toolbox.ToInt32.
            if (s == null) _allowedInstances = 1;
            else _allowedInstances = Toolbox.ToInt32(s);

            return base.ReadXmlChildren(xmlReader);
        }

        protected override bool WriteConfiguration(XmlWriter xmlWriter, LicenseFormat buildMode)
        {
            // The value is written only when it differs from 1, which matches the default used
            // when reading, so a round trip keeps it.
            if (_allowedInstances != 1) xmlWriter.WriteAttributeString("allowedInstances", _allowedInstances.ToString());
            return true;
        }

        private static readonly Dictionary<string, Semaphore> _semaphores = new Dictionary<string, Semaphore>();
        private string _baseCookie;
        private readonly List<string> _cookies = new List<string>();
        private int _allowedInstances = 1;
    }
}
