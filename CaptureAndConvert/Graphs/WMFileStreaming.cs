/*
 * Streams an archived ASF file to the network by reusing the analogue capture graph base, with its
 * inputs forced to composite video and 3.5 mm stereo audio. The constructor nulls the Windows
 * Media reader and writer pointers, records the file and tuner ID, and writes an announcement file
 * under the channel name "Composite". Build must start from the Init state; it calls Init,
 * Configure and WritetoNet in that order and then marks the graph Built.
 * ReadFriendlyAnalogueChannelName can replace the channel name from an XML mapping file.
 */
using System;
using System.Collections;
using System.Xml;
using CaptureAndConvert;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    public partial class WMFileStreaming : AnalogueTvCaptureGraph
    {
        private const int E_FAIL = -2147467259;

        private unsafe IWMReader* pIWMReader;
        private unsafe IWMReaderAdvanced* pIWMReaderAdvanced;
        private unsafe IWMHeaderInfo* pReaderHeaderInfo;
        private unsafe IWMWriter* pIWMWriter;
        private unsafe IWMWriterAdvanced* pIWMWriterAdvanced;
        private unsafe IWMHeaderInfo* pWriterHeaderInfo;
        private unsafe IWMWriterNetworkSink* pIWMWriterNetworkSink;
        private unsafe void* m_hEvent;
        private string pArchivedAsfFile;
        private byte tunerFriendlyID;
        private bool isDisposed;
        private string friendlyChannelNameToTune;

        public unsafe WMFileStreaming(String asfFileName, Byte tunerFriendlyID, DSTuner.CaptureDevice device, TunerInput videoPanelInput) :
            base(device, videoPanelInput)
        {
            pIWMReader                              = null;
            pIWMReaderAdvanced                      = null;
            pReaderHeaderInfo                       = null;
            pIWMWriter                              = null;
            pIWMWriterAdvanced                      = null;
            pWriterHeaderInfo                       = null;
            pIWMWriterNetworkSink                   = null;
            pArchivedAsfFile                        = asfFileName;
            this.tunerFriendlyID                    = tunerFriendlyID;
            isDisposed                              = false;
            friendlyChannelNameToTune               = "Composite";

            //Override the input type
            //
            inputType                       = DSTuner.TunerMode.Analogue;
            videoInput                      = TunerInput.Composite;
            audioInput                      = DSTuner.AudioInput.Stereo35mm;
            isTunedToAChannel               = true;

            // The announcement is written at construction, so it uses the default name "Composite"
            // rather than any name read later from the mapping file.
            pDShowFactory.DShowUtility.CreateAnnouncementFile(fullPathToCVLiveASXFolder, tunerFriendlyID, 0, friendlyChannelNameToTune);
        }

        public override void Build()
        {
            LnLog("WMFileStreaming::Build...");
            // Any state other than Init is reported as InvalidBuildState through
            // HandleRecorderException.
            if (graphState != GraphState.Init)
                HandleRecorderException(E_FAIL, Messages.InvalidBuildState);

            // If Init, Configure or WritetoNet throws, graphState stays Building.
            graphState = GraphState.Building;
            Init();

            // The byte tuner ID is widened to uint and offset by 1000, so tuner 2 passes 1002.
            Configure(tunerFriendlyID + 1000u, pArchivedAsfFile, 50, "");

            //build graph to push to IP
            //
            WritetoNet();

            graphState = GraphState.Built;
            LogLn("WMFileStreaming::Build DONE.");
        }

        // This graph doesn't have an audio mixer
        //
        public virtual AudioMixerProperty GetMasterVolume()
        {
            return null;
        }

        /// <summary>
        /// Obtains the friendly channel name associated with the analogue frequency in a local XML file.
        /// </summary>
        protected void ReadFriendlyAnalogueChannelName(int analogueChannelNumber)
        {
            XmlDocument xmlDocument = new XmlDocument();
            String gdvrInstallFolder = Constants.DVRInstallFolder;
            String xmlAnalogMappingsFile = Constants.CC_XML_ANALOG_CHANNEL_MAPPINGS_FILE;
            xmlDocument.Load(System.IO.Path.Combine(gdvrInstallFolder, xmlAnalogMappingsFile));

            // Only the document's own child nodes are scanned, so the matching element must be the
            // root element.
            for (IEnumerator enumNodes = xmlDocument.ChildNodes.GetEnumerator(); enumNodes.MoveNext();)
            {
                XmlNode node = enumNodes.Current as XmlNode;
                if (node.NodeType == XmlNodeType.Element && node.Name.Equals(Constants.XML_ANLG_ELEM_CHANNEL))
                {
                    for (IEnumerator enumElements = node.ChildNodes.GetEnumerator(); enumElements.MoveNext();)
                    {
                        XmlNode element = enumElements.Current as XmlNode;
                        // Each child of the channel element is expected to hold the channel number
                        // as its first attribute and the friendly name as its second.
                        String sChannelNumber = element.Attributes.Item(0).Value;
                        Log(String.Format("channel number = {0}", sChannelNumber));

                        // The attribute is trimmed and compared as text with the integer's decimal
                        // form, so " 5 " matches 5 but "05" does not.
                        if (sChannelNumber.Trim().Equals(analogueChannelNumber.ToString()))
                        {
                            friendlyChannelNameToTune = element.Attributes.Item(1).Value;
                            break;
                        }
                    }
                }
            }

            // Because the constructor sets "Composite", this fallback applies only if the name was
            // set to null; an unmatched lookup keeps the previous name.
            if (friendlyChannelNameToTune == null)
                friendlyChannelNameToTune = analogueChannelNumber.ToString();
            Log(String.Format("friendlyChannelNameToTune: {0}", friendlyChannelNameToTune));
        }
    }
}
