/*
 * Shared base that decides whether code runs inside a host (design) process, for limits that allow
 * or forbid that case. IsHostProcess returns true when the license context's usage mode is
 * Designtime. It also returns true when host names are listed and the entry assembly's file name
 * matches either a .NET command-line tool (while dotNetCommandIsHost is on) or a listed name. Host
 * names sit in a StringCollection whose change events are forwarded as HostNames property changes.
 * They are read from Host child elements and written back as Host elements, along with
 * dotNetCommandIsHost only when it is false.
 */
namespace DeployLX.Licensing.v5
{
    using System;
    using System.IO;
    using System.Reflection;
    using System.Xml;
    using App.Collections;
    using LicenseAttributes;

    [Serializable]
    internal abstract class DesigntimeOrRuntimeLimit : Limit
    {
        /// <summary>
        /// Creates a new DesigntimeOrRuntimeLimit.
        /// </summary>
        protected DesigntimeOrRuntimeLimit()
        {
            _hostNames = new StringCollection();
            _hostNames.AddChangedHandler(new CollectionChangedHandler(OnHostNamesChangedHandler));  
        }

        /// <summary>
        /// Called when the HostNames collection is changed.
        /// </summary>
        /// <param name="sender">The event source.</param>
        /// <param name="e">The <see cref="CollectionChangedEventArgs"/> instance containing the event data.</param>
        private void OnHostNamesChangedHandler(object sender, CollectionChangedEventArgs e)
        {
            this.OnPropertyChanged(sender, "HostNames", e);
        }

        /// <summary>
        /// Determines if the current phase is determined by the host names.
        /// </summary>
        /// <param name="tracer">The tracer.</param>
        protected bool IsHostProcess(LicenseContext tracer)
        {
            // Design-time usage mode counts as hosted, whatever the host list holds.
            if (tracer.UsageMode == System.ComponentModel.LicenseUsageMode.Designtime) return true;

            // With an empty host list, the tool-name check below is skipped too, so only
            // design-time mode counts.
            if (_hostNames.Count > 0)
            {
                // GetEntryAssembly returns null when the process was not started from a managed
                // executable, and then the result is false.
                Assembly entryAssembly = System.Reflection.Assembly.GetEntryAssembly();
                if (entryAssembly != null)
                {
                    // For example, an entry assembly at "C:\Tools\devenv.exe" yields "devenv".
                    string hostAppName = Path.GetFileNameWithoutExtension(entryAssembly.Location);
                    if (hostAppName != null)
                    {
                        // When the flag is on, compiler and assembler tools such as csc or vbc
                        // count as hosts, compared case-insensitively.
                        if (_dotNetCommandIsHost)
                        {
                            if (String.Compare(hostAppName, "csc", true) == 0) return true;
                            if (String.Compare(hostAppName, "al", true) == 0) return true;
                            if (String.Compare(hostAppName, "vbc", true) == 0) return true;
                            if (String.Compare(hostAppName, "lc", true) == 0) return true;
                            if (String.Compare(hostAppName, "ilasm", true) == 0) return true;
                            if (String.Compare(hostAppName, "jsc", true) == 0) return true;
                        }

                        foreach (string hostName in _hostNames)
                        {
                            // A case-insensitive exact match, e.g. host name "devenv" against
                            // "devenv".
                            if (String.Compare(hostName, hostAppName, true) == 0) return true;

                            // For names ending in ".exe", the first hostAppName.Length characters
                            // are compared, so "devenv.exe" with application name "devenv"
                            // compares "devenv" to "devenv" and matches.
                            if (hostName.Length > 4 && String.Compare(hostName, hostName.Length - 4, ".exe", 0, 4, true) == 0
                                && String.Compare(hostName, 0, hostAppName, 0, hostAppName.Length, true) == 0) return true;
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Reads the XML child.
        /// </summary>
        /// <param name="xmlReader">The XML reader.</param>
        protected override bool ReadConfiguration(XmlReader xmlReader)
        {
            // The flag is on unless the attribute is literally "false"; a missing attribute leaves
            // it true.
            _dotNetCommandIsHost = xmlReader.GetAttribute("dotNetCommandIsHost") != "false";

            // The list is cleared first, so reading again does not add to names from a previous
            // read.
            _hostNames.Clear();

            // An empty element has no children, so the reader only steps past it.
            if (xmlReader.IsEmptyElement)
            {
                xmlReader.Read();
            } 
            else
            {
                xmlReader.Read();
                // Host children go to the collection through their name attribute, nested Limit
                // elements go to the base reader, and anything else is skipped. The first
                // non-start node, the closing tag, is consumed and ends the loop.
                while (!xmlReader.EOF)
                {
                    if (xmlReader.IsStartElement())
                    {
                        switch (xmlReader.Name)
                        {
                            case "Host":
                                if (!_hostNames.ReadXml(xmlReader, null, "Host", "name", false)) return false;
                                break;

                            case "Limit":
                                if (!this.ReadBaseXmlChild(xmlReader)) return false;
                                break;

                            default:
                                xmlReader.Skip();
                                break;
                        }
                    }
                    else
                    {
                        xmlReader.Read();
                        break;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Writes the XML children.
        /// </summary>
        /// <param name="xmlWriter">The XML writer.</param>
        /// <param name="buildMode">Build Mode</param>
        protected override bool WriteConfiguration(XmlWriter xmlWriter, LicenseFormat buildMode)
        {
            if (!_dotNetCommandIsHost) xmlWriter.WriteAttributeString("dotNetCommandIsHost", "false");
            _hostNames.WriteXml(xmlWriter, null, "Host", "name");
            return true;
        }

        /// <summary>
        /// Clears the limits internal.
        /// </summary>
        protected internal override void Reset()
        {
            base.Reset();
            // Host names are cleared after the base reset; dotNetCommandIsHost keeps its current
            // value.
            _hostNames.Clear();
        }

        private StringCollection _hostNames;
        private bool _dotNetCommandIsHost = true;
    }
}
