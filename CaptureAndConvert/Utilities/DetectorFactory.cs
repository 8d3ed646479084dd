/*
 * Reads hardware values from WMI into a per-detector hashtable, then keeps a shared XML hardware
 * profile file in step with them and reports requirement warnings. QueryForProperties creates and
 * fills the hashtable, so it has to run before GetProperties, the property getters or
 * CheckDVRSystemRequirements read it. CheckDVRSystemRequirements creates the profile file if it is
 * absent, or loads it and compares the detector's own section child by child, updating changed
 * text in place and saving. Warnings come only on a run where the file or section was created or a
 * value changed. The factories each return a new detector of one kind.
 */
using System;
using System.Xml;
using System.Collections;
using System.IO;
using CaptureAndConvert;

namespace CaptureAndConvert.Utilities
{
    /// <summary>
    /// Managed wrapper whose single static member hands straight off to
    /// NativeMethods.printDriverDetails.
    /// </summary>
    public class ManagedAcmInterface
    {
        /// <summary>
        /// Takes no arguments and returns nothing, so any output comes only from the native side.
        /// </summary>
        public static void PrintDriverDetails() { NativeMethods.printDriverDetails(); }
    }
    /// <summary>
    /// Factory that returns a new OperatingSystemDetector on each call.
    /// </summary>
    public class OperatingSystemDetectorFactory : DVRSystemDetectorFactory
    {
        public OperatingSystemDetectorFactory() { }
        public override DVRSystemDetector CreateDVRSystemDetector() { return new OperatingSystemDetector(); }
    }
    /// <summary>
    /// Compares the processor values in processorHT with the Processor section of the shared
    /// hardware profile XML, and writes the file back when they differ.
    /// </summary>
    public class ProcessorDetector : DVRSystemDetector
    {
        private OperatingSystemDetector pOSDetector;
        /// <summary>
        /// Keyed by ProcessorProperties values, each holding the WMI value as text. Null until
        /// QueryForProperties runs, and replaced by a new table on every query.
        /// </summary>
        private System.Collections.Hashtable processorHT;
        /// <summary>
        /// Used only to write the profile; the file path is looked up on the DirectShowUtils
        /// singleton at each check.
        /// </summary>
        private DirectShowUtils pDShowUtil;

        /// <summary>
        /// Only caches the singleton. No WMI query runs here, so QueryForProperties has to be
        /// called before any lookup.
        /// </summary>
        public ProcessorDetector()
        {
            this.pDShowUtil = DirectShowUtils.Instance();
        }

        /// <summary>
        /// Indexes processorHT directly, so calling this before QueryForProperties throws
        /// NullReferenceException.
        /// </summary>
        public string GetProcessorProperty(ProcessorProperties pp) 
        {
            // Returns null when the property is missing or is not stored as a string.
            return processorHT[pp] as string;
        }

        /// <summary>
        /// Returns the same Hashtable instance the detector uses, so entries a caller adds or
        /// changes are what CheckDVRSystemRequirements later compares and writes.
        /// </summary>
        public override Hashtable GetProperties() { return processorHT; }

        /// <summary>
        /// Reads every ProcessorProperties value of the Win32_Processor WMI class.
        /// </summary>
        public override void QueryForProperties()
        {
            // A fresh table on each call means values from an earlier query are dropped, not
            // merged with the new ones.
            this.processorHT = new System.Collections.Hashtable();
            using (System.Management.ManagementObjectSearcher searcher = new System.Management.ManagementObjectSearcher("SELECT * FROM Win32_Processor"))
            {
                // WMI returns one object per processor instance. With two sockets both are read,
                // but AddProcessorProperty keeps the first object's values and ignores the
                // second's.
                foreach (System.Management.ManagementBaseObject mo in searcher.Get())
                {
                    // Each enum member's name is used as the WMI property name, so every member of
                    // ProcessorProperties must match a Win32_Processor property spelled the same
                    // way.
                    foreach (ProcessorProperties pp in Enum.GetValues(typeof(ProcessorProperties)))
                    {
                        // Convert.ToString turns a null WMI value into an empty string, so each
                        // queried property is stored as text and never as null. An empty value is
                        // therefore a real entry, not a missing one.
                        AddProcessorProperty(pp, Convert.ToString(mo[pp.ToString()]));
                    }
                }
            }
        }

        /// <summary>
        /// Returns a list of warnings, which is empty unless the profile was created or updated on
        /// this call. Exceptions are logged and swallowed, so a failure also gives an empty list.
        /// </summary>
        public override System.Collections.IList CheckDVRSystemRequirements()
        {
            LnLog("ProcessorDetector::CheckDVRSystemRequirements...");

            XmlDocumentType docType = null;

            XmlNode pRootXmlNode = null;
            XmlElement pNewInstallNode = null;
            XmlNodeList pNodeList = null;
            System.Collections.IEnumerator pRootEnumerator = null;

            XmlNodeList pDVRSystemConfigNodeList = null;
            System.Collections.IEnumerator pDVRSystemProfileRootEnumerator = null;
            XmlNode pDVRSystemProfileRootNode = null;

            XmlNodeList pPropertiesNodeList = null;
            System.Collections.IEnumerator pPropertiesEnumerator = null;
            XmlNode pPropertiesNode = null;
            Exception exception = null;
            // Set when the file is created, when a stored value differs, or when the section is
            // added. It decides both whether the file is saved and whether the warnings are
            // evaluated.
            bool isChanged = false;
            // Becomes true only when a Processor element is found directly under a profile root
            // element.
            bool hasFoundDVRSystemProfileRootNode = false;

            // Starts empty and gets at most one warning string from this detector.
            System.Collections.IList dvrSystemRequirementResults = new System.Collections.ArrayList();
            // Declared outside the try so the finally block can still close it when loading or
            // parsing throws.
            XmlTextReader reader = null;

            try
            {
                // A new document on each call; nothing from an earlier check is kept in memory.
                XmlDocument xmlDoc = new XmlDocument();
                // With no resolver, the document type and any external references in the profile
                // are never fetched.
                xmlDoc.XmlResolver = null;
                // ProcessorDetector and VideoAdapterDetector get the same path from the same
                // method, so both sections live in one file. Whichever runs first creates the file
                // with only its own section, and the other then finds the file without its section
                // and appends it.
                String fullFilename = DirectShowUtils.Instance().GetFullPathToDVRProfileXMLFile();

                if (!File.Exists(fullFilename))
                {
                    Log(string.Format("Could not locate {0}. Create a new file...", fullFilename));
                    // Marking the new file as a change makes the requirement check below run on
                    // the very first run.
                    isChanged = true;

                    // A new file starts with a DOCTYPE and a root element that share the same
                    // name, with the Processor section as the only child.
                    docType = xmlDoc.CreateDocumentType(Constants.DVR_SYSTEM_PROFILE_ROOT_NODE, null, null, null);
                    // DocumentElement is still null here, and InsertBefore with a null reference
                    // node appends. The DOCTYPE therefore becomes the first child, ahead of the
                    // root element added next.
                    xmlDoc.InsertBefore(docType, xmlDoc.DocumentElement);

                    pRootXmlNode = xmlDoc.CreateElement(Constants.DVR_SYSTEM_PROFILE_ROOT_NODE);
                    xmlDoc.AppendChild(pRootXmlNode);

                    // Processor 
                    pNewInstallNode = xmlDoc.CreateElement(Constants.DVR_SYSTEM_Processor_NODE);
                    // Only these five properties are written to the profile. Any other queried
                    // values, such as NumberOfProcessors, stay only in processorHT.
                    AppendXmlNode(xmlDoc, ProcessorProperties.CurrentClockSpeed, pNewInstallNode);
                    AppendXmlNode(xmlDoc, ProcessorProperties.ExtClock, pNewInstallNode);
                    AppendXmlNode(xmlDoc, ProcessorProperties.NumberOfCores, pNewInstallNode);
                    AppendXmlNode(xmlDoc, ProcessorProperties.NumberOfLogicalProcessors, pNewInstallNode);
                    AppendXmlNode(xmlDoc, ProcessorProperties.ProcessorType, pNewInstallNode);
                    // The section is attached after its children are filled, so it reaches the
                    // root complete.
                    pRootXmlNode.AppendChild(pNewInstallNode);

                    pDShowUtil.WriteXmlContentTo(fullFilename, xmlDoc);
                    LogLn("New hardware profile xml file is created.");
                }
                else
                {
                    LogLn(String.Format("Hardware proflie xml file is located: {0}.", fullFilename));
                    
                    // This reader is only closed; the document is loaded from the path by
                    // XmlDocument itself.
                    reader = new XmlTextReader(fullFilename);
                    xmlDoc.Load(fullFilename);

                    // Please note that this should not work for multiple tuners system since every tuner will load @ the same time and they are both accessing the same file, need file lock here..
                    pNodeList = xmlDoc.ChildNodes;
                    // Walks the document's top-level nodes, which can include the DOCTYPE,
                    // comments and processing instructions. The element check below skips these.
                    pRootEnumerator = pNodeList.GetEnumerator();
                    pRootXmlNode = null;
                    hasFoundDVRSystemProfileRootNode = false;
                    // Stops at the first root element that has no Processor child or whose values
                    // changed. Later root elements are never visited.
                    while (pRootEnumerator.MoveNext())
                    {
                        pRootXmlNode = pRootEnumerator.Current as XmlNode;
                        // The name match is case-sensitive, so a root element spelled with
                        // different case is not recognised.
                        if (pRootXmlNode.NodeType == XmlNodeType.Element && pRootXmlNode.Name.Equals(Constants.DVR_SYSTEM_PROFILE_ROOT_NODE))
                        {
                            pDVRSystemConfigNodeList = pRootXmlNode.ChildNodes;
                            pDVRSystemProfileRootEnumerator = pDVRSystemConfigNodeList.GetEnumerator();
                            pDVRSystemProfileRootNode = null;
                            while (pDVRSystemProfileRootEnumerator.MoveNext())
                            {
                                pDVRSystemProfileRootNode = pDVRSystemProfileRootEnumerator.Current as XmlNode;
                                // Sibling sections such as VideoAdapter fail this check and are
                                // left untouched, so this detector edits only its own part of the
                                // shared file.
                                if (pDVRSystemProfileRootNode.NodeType == XmlNodeType.Element && pDVRSystemProfileRootNode.Name.Equals(Constants.DVR_SYSTEM_Processor_NODE))
                                {
                                    hasFoundDVRSystemProfileRootNode = true;
                                    pPropertiesNodeList = pDVRSystemProfileRootNode.ChildNodes;
                                    pPropertiesEnumerator = pPropertiesNodeList.GetEnumerator();
                                    pPropertiesNode = null;

                                    // Every child is checked, even after one has changed, because
                                    // IsValueChanged also writes the current value into the node.
                                    while (pPropertiesEnumerator.MoveNext())
                                    {
                                        pPropertiesNode = pPropertiesEnumerator.Current as XmlNode;
                                        // A non-element child, such as an XML comment, has a name
                                        // like #comment that matches no property. It also counts
                                        // as changed, so the file is saved on every run while it
                                        // is there.
                                        if (IsValueChanged(pPropertiesNode))
                                        {
                                            isChanged = true;
                                        }
                                    }

                                    // Leaves the section loop; a second Processor section under
                                    // the same root is not examined once a change is found.
                                    if (isChanged)
                                    {
                                        break;
                                    }
                                }
                            }

                            // When the section is found and unchanged, the loop runs on through
                            // the remaining top-level nodes. After the single root element of
                            // well-formed XML, those can only be non-element nodes, so nothing
                            // else is matched.
                            if (!hasFoundDVRSystemProfileRootNode || isChanged)
                            {
                                break;
                            }
                        }
                    }

                    if (reader != null)
                    {
                        // Setting the reference to null stops the finally block from closing the
                        // reader a second time.
                        reader.Close();
                        reader = null;
                    }

                    // Saves the file before the missing-section block below, so a missing section
                    // causes two writes.
                    if (isChanged)
                    {
                        // Writes the in-place text updates that IsValueChanged made to the loaded
                        // document.
                        pDShowUtil.WriteXmlContentTo(fullFilename, xmlDoc);
                    }

                    // this node is not found, create a new one...
                    if (!hasFoundDVRSystemProfileRootNode)
                    {
                        // Adding the missing section counts as a change, so the requirement check
                        // runs for this call too.
                        isChanged = true;
                        // Processor 
                        pNewInstallNode = xmlDoc.CreateElement(Constants.DVR_SYSTEM_Processor_NODE);
                        // Builds the same five children, in the same order, as a newly created
                        // file.
                        AppendXmlNode(xmlDoc, ProcessorProperties.CurrentClockSpeed,pNewInstallNode);
                        AppendXmlNode(xmlDoc, ProcessorProperties.ExtClock, pNewInstallNode);
                        AppendXmlNode(xmlDoc, ProcessorProperties.NumberOfCores, pNewInstallNode);
                        AppendXmlNode(xmlDoc, ProcessorProperties.NumberOfLogicalProcessors, pNewInstallNode);
                        AppendXmlNode(xmlDoc, ProcessorProperties.ProcessorType, pNewInstallNode);
                        // pRootXmlNode is still the last node the loop visited. That is the
                        // profile root only when the loop exited with break.
                        pRootXmlNode.AppendChild(pNewInstallNode);

                        // Saves again so the appended section reaches the file.
                        pDShowUtil.WriteXmlContentTo(fullFilename, xmlDoc);
                    }

                }   // end of else

            }
            catch (Exception e)
            {
                exception = e;
                // The exception is logged and swallowed. Whatever value isChanged had reached
                // still drives the requirement check below; for example, a failed save after a
                // change was found still yields the warnings.
                Log(String.Format("Encountered an exception in CheckDVRSystemRequirements\r\n{0}", e.ToString()));
            }
            finally
            {
                // Closes the reader only when an exception skipped the close above; otherwise the
                // reference is already null.
                if (reader != null)
                {
                    reader.Close();
                }
            }

            // Gating on isChanged means an under-spec machine is warned on the first run and after
            // each hardware change, not on every run.
            if(isChanged)
            {
                // NumberOfProcessors is not among the values written to the XML. If it is absent,
                // Convert turns the null string into 0, so the single-core check does not fire.
                UInt16 numberOfProcessors = Convert.ToUInt16(processorHT[ProcessorProperties.NumberOfProcessors] as string);
                // These conversions sit outside the try. Text that is not a number, including an
                // empty string, raises FormatException to the caller. A null lookup result gives
                // 0.
                UInt32 currentClockSpeed = Convert.ToUInt32(processorHT[ProcessorProperties.CurrentClockSpeed] as string);

                // With one processor and a clock of 2000 MHz, 2000 < 2400 adds the warning. With
                // 2400 MHz or more, or with two processors, nothing is added.
                if(numberOfProcessors == 1)
                {
                    // The clock speed is in MHz: a value of 2399 means 2.399 GHz and triggers the
                    // warning.
                    if(currentClockSpeed < 2400)
                    {
                        dvrSystemRequirementResults.Add("Single-Core CPU is detected and clock speed is less than 2.4GHz.");
                    }
                }
            }

            return dvrSystemRequirementResults;
        }

        /// <summary>
        /// Every exception is caught and logged, so a failed add leaves the property out and later
        /// lookups for it return null.
        /// </summary>
        private void AddProcessorProperty(ProcessorProperties pp, string propertyValue)
        {
            try
            {
                // The first value wins; a later Add for the same key is ignored.
                if (!this.processorHT.Contains(pp))
                {
                    this.processorHT.Add(pp, propertyValue);
                }
            }
            catch (Exception e)
            {
                this.Log(string.Format("Encountered an exception in AddProcessorProperty.\r\n{0}", e.ToString()));
            }
        }


        /// <summary>
        /// Maps the processor architecture code to a name; any code not listed gives "Invalid
        /// value".
        /// </summary>
        private string GetArchitectureDescription(UInt32 value)
        {
            // Architecture codes are numeric. Values not in this list, such as 4, 5, 7 or 8, fall
            // through to the default text.
            switch (value)
            {                
                case 0:
                    return "x86";
                case 1:
                    return "MIPS";
                case 2:
                    return "Alpha";
                case 3:
                    return "PowerPC";                
                case 6:
                    return "Intel Itanium Processor Family (IPF)";
                case 9:
                    return "x64";
                default:
                    return "Invalid value";
            }
        }

        private Double GetCurrentClockSpeedValueInGHz(UInt32 value)
        {
            // Turns MHz into GHz, for example 2400 becomes 2.4.
            return (Double)value / 1000;
        }

        /// <summary>
        /// Elements are appended in call order, so the order of AppendXmlNode calls sets the
        /// element order in the file.
        /// </summary>
        private void AppendXmlNode(XmlDocument pXmlDoc, ProcessorProperties pp, XmlElement pParentElement)
        {
            // The element name is the enum member name, which is the same string IsValueChanged
            // compares against.
            XmlElement element = pXmlDoc.CreateElement(Enum.GetName(typeof(ProcessorProperties), pp));
            // A property absent from processorHT gives null here, which is what the element's text
            // is then set to.
            string content = processorHT[pp] as string;
            element.InnerText = content;
            pParentElement.AppendChild(element);
        }

        /// <summary>
        /// Returns true and overwrites the node's text with the current value when they differ. A
        /// missing current value or an unknown element name also counts as changed.
        /// </summary>
        private bool IsValueChanged(XmlNode pXmlNode)
        {
            // Matches on element name with an ordinal, case-sensitive comparison. An element named
            // currentclockspeed matches no branch and falls to the final return true.
            if (pXmlNode.Name.Equals(Enum.GetName(typeof(ProcessorProperties), ProcessorProperties.CurrentClockSpeed)))
            {
                // The first two branches index processorHT directly and the rest go through
                // GetProcessorProperty. Both do the same lookup, so the results agree.
                string s = processorHT[ProcessorProperties.CurrentClockSpeed] as string;
                if (s == null)
                {
                    return true;
                }

                // An exact string comparison: stored text of "2400 " against a current value of
                // "2400" counts as changed and is rewritten.
                if (s.Equals(pXmlNode.InnerText))
                {
                    return false;
                }
                else
                {
                    // Overwriting the node in place is what lets the later save record the new
                    // value. For example, stored text 2400 with a current value of 2600 becomes
                    // 2600 and returns true.
                    pXmlNode.InnerText = s;
                    return true;
                }
            }
            else if (pXmlNode.Name.Equals(Enum.GetName(typeof(ProcessorProperties), ProcessorProperties.ExtClock)))
            {
                string s = processorHT[ProcessorProperties.ExtClock] as string;
                if (s == null)
                {
                    return true;
                }

                if (s.Equals(pXmlNode.InnerText))
                {
                    return false;
                }
                else
                {
                    pXmlNode.InnerText = s;
                    return true;
                }
            }
            else if (pXmlNode.Name.Equals(Enum.GetName(typeof(ProcessorProperties), ProcessorProperties.NumberOfCores)))
            {
                // GetProcessorProperty returns null when the entry is missing, which the next
                // check treats as changed.
                string s = this.GetProcessorProperty(ProcessorProperties.NumberOfCores);
                if (s == null)
                {
                    return true;
                }

                if (s.Equals(pXmlNode.InnerText))
                {
                    return false;
                }
                else
                {
                    pXmlNode.InnerText = s;
                    return true;
                }
            }
            else if (pXmlNode.Name.Equals(Enum.GetName(typeof(ProcessorProperties), ProcessorProperties.NumberOfLogicalProcessors)))
            {
                string s = this.GetProcessorProperty(ProcessorProperties.NumberOfLogicalProcessors);
                if (s == null)
                {
                    return true;
                }

                if (s.Equals(pXmlNode.InnerText))
                {
                    return false;
                }
                else
                {
                    pXmlNode.InnerText = s;
                    return true;
                }
            }
            else if (pXmlNode.Name.Equals(Enum.GetName(typeof(ProcessorProperties), ProcessorProperties.ProcessorType)))
            {
                string s = this.GetProcessorProperty(ProcessorProperties.ProcessorType);
                if (s == null)
                {
                    return true;
                }

                if (s.Equals(pXmlNode.InnerText))
                {
                    return false;
                }
                else
                {
                    pXmlNode.InnerText = s;
                    return true;
                }
            }
           
            // Any unexpected child element marks the profile as changed, so the file is rewritten
            // on every run while such an element exists.
            return true;
        }
    }
    public class ProcessorDetectorFactory : DVRSystemDetectorFactory
    {
        public ProcessorDetectorFactory() { }
        /// <summary>
        /// Each call builds a new ProcessorDetector that has not been queried yet; the caller must
        /// run QueryForProperties on it.
        /// </summary>
        public override DVRSystemDetector CreateDVRSystemDetector() { return new ProcessorDetector(); }
    }
    /// <summary>
    /// Same profile handling as ProcessorDetector, but for the VideoAdapter section and the values
    /// in videoControlHT.
    /// </summary>
    public class VideoAdapterDetector : DVRSystemDetector
    {
        /// <summary>
        /// Keyed by VideoAdapterProperties values, holding WMI values as text. It is created by
        /// QueryForProperties, like processorHT.
        /// </summary>
        private System.Collections.Hashtable videoControlHT;
        private DirectShowUtils pDShowUtil;

        /// <summary>
        /// Only caches the singleton; QueryForProperties must still be called before any lookup.
        /// </summary>
        public VideoAdapterDetector()
        {
            this.pDShowUtil = DirectShowUtils.Instance();
        }
        /// <summary>
        /// Indexes the table directly, so this throws NullReferenceException if QueryForProperties
        /// has not run.
        /// </summary>
        public string GetVideoControllerProperty(VideoAdapterProperties vc)
        {
            return videoControlHT[vc] as string;
        }
        /// <summary>
        /// Hands out the detector's own table, not a copy, so changes made through it affect later
        /// checks.
        /// </summary>
        public override Hashtable GetProperties() { return videoControlHT; }

        /// <summary>
        /// Reads every VideoAdapterProperties value of the Win32_VideoController WMI class.
        /// </summary>
        public override void QueryForProperties()
        {
            // A new table on each call drops any values from an earlier query.
            this.videoControlHT = new System.Collections.Hashtable();
            using (System.Management.ManagementObjectSearcher searcher = new System.Management.ManagementObjectSearcher("SELECT * FROM Win32_VideoController"))
            {
                // On a machine with several video controllers, each is read but only the first
                // one's values are kept, since AddVideoAdapterProperty keeps the first entry per
                // key.
                foreach (System.Management.ManagementBaseObject mo in searcher.Get())
                {
                    foreach (VideoAdapterProperties vap in Enum.GetValues(typeof(VideoAdapterProperties)))
                    {
                        // Enum member names must match Win32_VideoController property names. Null
                        // WMI values become empty strings through Convert.ToString.
                        AddVideoAdapterProperty(vap, Convert.ToString(mo[vap.ToString()]));
                    }
                }
            }
        }

        /// <summary>
        /// Follows the same create, load, compare, update and save steps as the processor check,
        /// over the VideoAdapter section's ten children. Warnings come only when isChanged is set,
        /// covering adapter memory below 128 MB and a colour depth below 32 bits per pixel.
        /// </summary>
        public override System.Collections.IList CheckDVRSystemRequirements()
        {
            LnLog("VideoAdapterDetector::CheckDVRSystemRequirements...");

            XmlDocumentType docType = null;

            XmlNode pRootXmlNode = null;
            XmlElement pNewInstallNode = null;
            XmlNodeList pNodeList = null;
            System.Collections.IEnumerator pRootEnumerator = null;

            XmlNodeList pDVRSystemConfigNodeList = null;
            System.Collections.IEnumerator pDVRSystemProfileRootEnumerator = null;
            XmlNode pDVRSystemProfileRootNode = null;

            XmlNodeList pPropertiesNodeList = null;
            System.Collections.IEnumerator pPropertiesEnumerator = null;
            XmlNode pPropertiesNode = null;
            Exception exception = null;
            bool isChanged = false;
            bool hasFoundDVRSystemProfileRootNode = false;

            System.Collections.IList dvrSystemRequirementResults = new System.Collections.ArrayList();
            XmlTextReader reader = null;

            try
            {
                XmlDocument xmlDoc = new XmlDocument();
                // Clearing the resolver keeps the DOCTYPE and any external references from being
                // fetched while the profile loads.
                xmlDoc.XmlResolver = null;
                String fullFilename = DirectShowUtils.Instance().GetFullPathToDVRProfileXMLFile();

                if (!File.Exists(fullFilename))
                {
                    Log(string.Format("Could not locate {0}. Create a new file...", fullFilename));
                    isChanged = true;

                    docType = xmlDoc.CreateDocumentType(Constants.DVR_SYSTEM_PROFILE_ROOT_NODE, null, null, null);
                    // With no document element yet, a null reference node appends, so the DOCTYPE
                    // comes first.
                    xmlDoc.InsertBefore(docType, xmlDoc.DocumentElement);

                    pRootXmlNode = xmlDoc.CreateElement(Constants.DVR_SYSTEM_PROFILE_ROOT_NODE);
                    xmlDoc.AppendChild(pRootXmlNode);

                    // Video Adapter 
                    pNewInstallNode = xmlDoc.CreateElement(Constants.DVR_SYSTEM_VideoAdapter_NODE);
                    // Ten properties are written for this section, in this order. The same order
                    // is reused when a missing section is added.
                    AppendXmlNode(xmlDoc, VideoAdapterProperties.AdapterRAM, pNewInstallNode);
                    AppendXmlNode(xmlDoc, VideoAdapterProperties.Name, pNewInstallNode);
                    AppendXmlNode(xmlDoc, VideoAdapterProperties.CurrentBitsPerPixel, pNewInstallNode);
                    AppendXmlNode(xmlDoc, VideoAdapterProperties.InfFilename, pNewInstallNode);
                    AppendXmlNode(xmlDoc, VideoAdapterProperties.InfSection, pNewInstallNode);
                    AppendXmlNode(xmlDoc, VideoAdapterProperties.InstalledDisplayDrivers, pNewInstallNode);
                    AppendXmlNode(xmlDoc, VideoAdapterProperties.VideoArchitecture, pNewInstallNode);
                    AppendXmlNode(xmlDoc, VideoAdapterProperties.VideoMemoryType, pNewInstallNode);
                    AppendXmlNode(xmlDoc, VideoAdapterProperties.VideoMode, pNewInstallNode);
                    AppendXmlNode(xmlDoc, VideoAdapterProperties.VideoProcessor, pNewInstallNode);
                    pRootXmlNode.AppendChild(pNewInstallNode);

                    pDShowUtil.WriteXmlContentTo(fullFilename, xmlDoc);
                    LogLn("New hardware profile xml file is created.");
                }
                else
                {
                    LogLn(String.Format("Hardware proflie xml file is located: {0}.", fullFilename));

                    reader = new XmlTextReader(fullFilename);
                    // The document is loaded by path. The reader opened above is only closed
                    // later.
                    xmlDoc.Load(fullFilename);

                    // Please note that this should not work for multiple tuners system since every tuner will load @ the same time and they are both accessing the same file, need file lock here..
                    pNodeList = xmlDoc.ChildNodes;
                    pRootEnumerator = pNodeList.GetEnumerator();
                    pRootXmlNode = null;
                    hasFoundDVRSystemProfileRootNode = false;
                    while (pRootEnumerator.MoveNext())
                    {
                        pRootXmlNode = pRootEnumerator.Current as XmlNode;
                        if (pRootXmlNode.NodeType == XmlNodeType.Element && pRootXmlNode.Name.Equals(Constants.DVR_SYSTEM_PROFILE_ROOT_NODE))
                        {
                            pDVRSystemConfigNodeList = pRootXmlNode.ChildNodes;
                            pDVRSystemProfileRootEnumerator = pDVRSystemConfigNodeList.GetEnumerator();
                            pDVRSystemProfileRootNode = null;
                            while (pDVRSystemProfileRootEnumerator.MoveNext())
                            {
                                pDVRSystemProfileRootNode = pDVRSystemProfileRootEnumerator.Current as XmlNode;
                                // Only the VideoAdapter section is compared; the Processor section
                                // is skipped.
                                if (pDVRSystemProfileRootNode.NodeType == XmlNodeType.Element && pDVRSystemProfileRootNode.Name.Equals(Constants.DVR_SYSTEM_VideoAdapter_NODE))
                                {
                                    hasFoundDVRSystemProfileRootNode = true;
                                    pPropertiesNodeList = pDVRSystemProfileRootNode.ChildNodes;
                                    pPropertiesEnumerator = pPropertiesNodeList.GetEnumerator();
                                    pPropertiesNode = null;

                                    while (pPropertiesEnumerator.MoveNext())
                                    {
                                        pPropertiesNode = pPropertiesEnumerator.Current as XmlNode;
                                        // Every child is checked even after a change, because
                                        // IsValueChanged also writes the current value into each
                                        // changed node.
                                        if (IsValueChanged(pPropertiesNode))
                                        {
                                            isChanged = true;
                                        }
                                    }

                                    if (isChanged)
                                    {
                                        // Once a change is found, any later VideoAdapter sections
                                        // are not checked.
                                        break;
                                    }
                                }
                            }

                            // Breaks out once the profile root has been handled and either has no
                            // VideoAdapter section or has a change.
                            if (!hasFoundDVRSystemProfileRootNode || isChanged)
                            {
                                break;
                            }
                        }
                    }

                    if (reader != null)
                    {
                        reader.Close();
                        reader = null;
                    }

                    if (isChanged)
                    {
                        // Saves the in-place updates before any missing section is added, so a
                        // missing section leads to a second save.
                        pDShowUtil.WriteXmlContentTo(fullFilename, xmlDoc);
                    }

                    // this node is not found, create a new one...
                    if (!hasFoundDVRSystemProfileRootNode)
                    {
                        // Adding the section counts as a change, so the warnings below are
                        // evaluated.
                        isChanged = true;
                        // Video Adapter 
                        pNewInstallNode = xmlDoc.CreateElement(Constants.DVR_SYSTEM_VideoAdapter_NODE);
                        AppendXmlNode(xmlDoc, VideoAdapterProperties.AdapterRAM, pNewInstallNode);
                        AppendXmlNode(xmlDoc, VideoAdapterProperties.Name, pNewInstallNode);
                        AppendXmlNode(xmlDoc, VideoAdapterProperties.CurrentBitsPerPixel, pNewInstallNode);
                        AppendXmlNode(xmlDoc, VideoAdapterProperties.InfFilename, pNewInstallNode);
                        AppendXmlNode(xmlDoc, VideoAdapterProperties.InfSection, pNewInstallNode);
                        AppendXmlNode(xmlDoc, VideoAdapterProperties.InstalledDisplayDrivers, pNewInstallNode);
                        AppendXmlNode(xmlDoc, VideoAdapterProperties.VideoArchitecture, pNewInstallNode);
                        AppendXmlNode(xmlDoc, VideoAdapterProperties.VideoMemoryType, pNewInstallNode);
                        AppendXmlNode(xmlDoc, VideoAdapterProperties.VideoMode, pNewInstallNode);
                        AppendXmlNode(xmlDoc, VideoAdapterProperties.VideoProcessor, pNewInstallNode);
                        // pRootXmlNode still holds the last top-level node the loop visited, as in
                        // the processor check.
                        pRootXmlNode.AppendChild(pNewInstallNode);

                        pDShowUtil.WriteXmlContentTo(fullFilename, xmlDoc);
                    }

                }   // end of else

            }
            catch (Exception e)
            {
                exception = e;
                // Logged and swallowed; the warnings below still depend on how far isChanged got.
                Log(String.Format("Encountered an exception in CheckDVRSystemRequirements\r\n{0}", e.ToString()));
            }
            finally
            {
                // Closes the reader only if an exception skipped the close above.
                if (reader != null)
                {
                    reader.Close();
                }
            }

            // Outside the try, so non-numeric text, including an empty string, raises
            // FormatException to the caller.
            if (isChanged)
            {
                // 134217728 bytes is 128 MB (128 × 2^20). Convert.ToUInt32 treats a missing value
                // as 0, so a missing value triggers the warning.
                if (Convert.ToUInt32(videoControlHT[VideoAdapterProperties.AdapterRAM] as string) < 134217728)
                {
                    dvrSystemRequirementResults.Add("Video card memory is less than 128 MB.");
                }

                // A missing bit depth also gives 0 and triggers the warning.
                if (Convert.ToUInt32(videoControlHT[VideoAdapterProperties.CurrentBitsPerPixel] as string) < 32)
                {
                    dvrSystemRequirementResults.Add("Color quality is not set to 32 bit.");
                }
            }

            return dvrSystemRequirementResults;

        }

        /// <summary>
        /// The first value stored for a key is kept, and any exception is logged, leaving that
        /// property absent.
        /// </summary>
        private void AddVideoAdapterProperty(VideoAdapterProperties vap, string propertyValue)
        {
            try
            {
                if (!this.videoControlHT.Contains(vap))
                {
                    this.videoControlHT.Add(vap, propertyValue);
                }
            }
            catch (Exception e)
            {
                this.Log(string.Format("Encountered an exception in AddVideoAdapterProperty.\r\n{0}", e.ToString()));
            }
        }

        /// <summary>
        /// 1073741824 bytes shifted right by 20 gives 1024, so the result is "1024 MB".
        /// </summary>
        private string GetAdapterRAM(UInt32 value)
        {
            // Shifting right by 20 bits divides by 2^20, which drops any partial MB: 134217728
            // becomes "128 MB".
            UInt32 mb = (value >> 20);
            return mb.ToString() + " MB";
        }

        private string GetCurrentNumberOfColorsDescription(UInt64 value)
        {
            // 32 × 134217728 is 2^32, the number of colours at 32 bits per pixel. 16 × 1048576 is
            // 2^24, the number at 24 bits.
            if (value == ((UInt64)32 * 134217728))       // 2 ^ 32
            {
                return "32 bit";
            }
            else if (value == 16 * 1048576)
            {
                return "24 bit";
            }
            else if (value == 65536)            // 2 ^ 16
            {
                // Only these exact counts are mapped; a value such as 65535 returns "Unknown".
                return "16 bit";
            }
            else if (value == 256)              // 2 ^ 8
            {
                return "8 bit";
            }
            else
            {
                return "Unknown";
            }
        }

        /// <summary>
        /// Element names are the enum member names, the same strings IsValueChanged matches
        /// against, so the two must stay in step.
        /// </summary>
        private void AppendXmlNode(XmlDocument pXmlDoc, VideoAdapterProperties vap, XmlElement pParentElement)
        {
            XmlElement element = pXmlDoc.CreateElement(Enum.GetName(typeof(VideoAdapterProperties), vap));
            string content = videoControlHT[vap] as string;
            element.InnerText = content;
            pParentElement.AppendChild(element);
        }

        /// <summary>
        /// As in the processor version, a missing current value or an unknown element name counts
        /// as changed.
        /// </summary>
        private bool IsValueChanged(XmlNode pXmlNode)
        {
            // Name matching is ordinal and case-sensitive, just as in the processor version.
            if (pXmlNode.Name.Equals(Enum.GetName(typeof(VideoAdapterProperties), VideoAdapterProperties.AdapterRAM)))
            {
                // The first two branches index the table directly and the rest use
                // GetVideoControllerProperty. The lookup is the same either way.
                string s = videoControlHT[VideoAdapterProperties.AdapterRAM] as string;
                if (s == null)
                {
                    return true;
                }
                if (s.Equals(pXmlNode.InnerText))
                {
                    return false;
                }
                else
                {
                    // Writing the current value into the node lets the later save store it. For
                    // example, stored AdapterRAM of 134217728 with a current value of 268435456 is
                    // replaced and returns true.
                    pXmlNode.InnerText = s;
                    return true;
                }
            }
            else if (pXmlNode.Name.Equals(Enum.GetName(typeof(VideoAdapterProperties), VideoAdapterProperties.Name)))
            {
                string s = videoControlHT[VideoAdapterProperties.Name] as string;
                if (s == null)
                {
                    return true;
                }
                if (s.Equals(pXmlNode.InnerText))
                {
                    return false;
                }
                else
                {
                    pXmlNode.InnerText = s;
                    return true;
                }
            }
            else if (pXmlNode.Name.Equals(Enum.GetName(typeof(VideoAdapterProperties), VideoAdapterProperties.CurrentBitsPerPixel)))
            {
                string s = this.GetVideoControllerProperty(VideoAdapterProperties.CurrentBitsPerPixel);
                if (s == null)
                {
                    return true;
                }
                if (s.Equals(pXmlNode.InnerText))
                {
                    return false;
                }
                else
                {
                    pXmlNode.InnerText = s;
                    return true;
                }
            }
            else if (pXmlNode.Name.Equals(Enum.GetName(typeof(VideoAdapterProperties), VideoAdapterProperties.InfFilename)))
            {
                string s = this.GetVideoControllerProperty(VideoAdapterProperties.InfFilename);
                if (s == null)
                {
                    return true;
                }
                if (s.Equals(pXmlNode.InnerText))
                {
                    return false;
                }
                else
                {
                    pXmlNode.InnerText = s;
                    return true;
                }
            }
            else if (pXmlNode.Name.Equals(Enum.GetName(typeof(VideoAdapterProperties), VideoAdapterProperties.InfSection)))
            {
                string s = this.GetVideoControllerProperty(VideoAdapterProperties.InfSection);
                if (s == null)
                {
                    return true;
                }
                if (s.Equals(pXmlNode.InnerText))
                {
                    return false;
                }
                else
                {
                    pXmlNode.InnerText = s;
                    return true;
                }
            }
            else if (pXmlNode.Name.Equals(Enum.GetName(typeof(VideoAdapterProperties), VideoAdapterProperties.InstalledDisplayDrivers)))
            {
                string s = this.GetVideoControllerProperty(VideoAdapterProperties.InstalledDisplayDrivers);
                if (s == null)
                {
                    return true;
                }
                if (s.Equals(pXmlNode.InnerText))
                {
                    return false;
                }
                else
                {
                    pXmlNode.InnerText = s;
                    return true;
                }
            }
            else if (pXmlNode.Name.Equals(Enum.GetName(typeof(VideoAdapterProperties), VideoAdapterProperties.VideoArchitecture)))
            {
                string s = this.GetVideoControllerProperty(VideoAdapterProperties.VideoArchitecture);
                if (s == null)
                {
                    return true;
                }
                if (s.Equals(pXmlNode.InnerText))
                {
                    return false;
                }
                else
                {
                    pXmlNode.InnerText = s;
                    return true;
                }
            }
            else if (pXmlNode.Name.Equals(Enum.GetName(typeof(VideoAdapterProperties), VideoAdapterProperties.VideoMemoryType)))
            {
                string s = this.GetVideoControllerProperty(VideoAdapterProperties.VideoMemoryType);
                if (s == null)
                {
                    return true;
                }
                if (s.Equals(pXmlNode.InnerText))
                {
                    return false;
                }
                else
                {
                    pXmlNode.InnerText = s;
                    return true;
                }
            }
            else if (pXmlNode.Name.Equals(Enum.GetName(typeof(VideoAdapterProperties), VideoAdapterProperties.VideoMode)))
            {
                string s = this.GetVideoControllerProperty(VideoAdapterProperties.VideoMode);
                if (s == null)
                {
                    return true;
                }
                if (s.Equals(pXmlNode.InnerText))
                {
                    return false;
                }
                else
                {
                    pXmlNode.InnerText = s;
                    return true;
                }
            }
            else if (pXmlNode.Name.Equals(Enum.GetName(typeof(VideoAdapterProperties), VideoAdapterProperties.VideoProcessor)))
            {
                string s = this.GetVideoControllerProperty(VideoAdapterProperties.VideoProcessor);
                if (s == null)
                {
                    return true;
                }
                if (s.Equals(pXmlNode.InnerText))
                {
                    return false;
                }
                else
                {
                    pXmlNode.InnerText = s;
                    return true;
                }
            }
            else
            {
                // Any child whose name matches none of the ten properties, including non-element
                // nodes such as comments, makes the section count as changed on every run.
                return true;
            }
        }
    }
    /// <summary>
    /// Factory that returns a new VideoAdapterDetector on each call.
    /// </summary>
    public class VideoAdapterDetectorFactory : DVRSystemDetectorFactory
    {
        public VideoAdapterDetectorFactory() { }
        /// <summary>
        /// Each call builds a new, unqueried VideoAdapterDetector; the caller must run
        /// QueryForProperties on it before checking requirements.
        /// </summary>
        public override DVRSystemDetector CreateDVRSystemDetector() { return new VideoAdapterDetector(); }
    }

}
