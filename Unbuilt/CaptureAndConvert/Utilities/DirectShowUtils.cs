/*
 * Helpers for building DirectShow capture graphs: they pick MPEG-2 demultiplexer output pin names
 * by operating system, read analogue and DVB-T channel lists from XML, register and unregister a
 * fixed set of COM filter DLLs, and compare and format version strings and media times. A static
 * singleton, made by Instance from a CaptureDevice, backs the instance Log methods; every other
 * helper is static and logs through Logger. The static osDetector must be assigned before any pin
 * lookup runs. Errors go through the Handle*Exception methods, which log, try a diagnostic dump
 * and then always throw, so no caller continues past them.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

using DirectShowLib;
using DirectShowLib.BDA;
using DirectShowLib.DES;

using CaptureAndConvert.Graphs;


namespace CaptureAndConvert.Utilities
{
   public partial class DirectShowUtils
   {
      /// <summary>
      /// Standard COM HRESULT failure codes, returned or passed to the exception helpers; as
      /// negative ints they make any "hr != 0" check treat them as failure.
      /// </summary>
      private const int E_FAIL = unchecked((int)0x80004005);
      private const int E_INVALIDARG = unchecked((int)0x80070057);
      private const int E_NOINTERFACE = unchecked((int)0x80004002);

      /// <summary>
      /// Capture device whose DVRLog writer receives the instance Log, LnLog and LogLn output; when
      /// it is null those methods write nothing.
      /// </summary>
      private CaptureDevice pCD;
      /// <summary>
      /// Shared instance handed out by Instance; it is replaced each time Instance gets a non-null
      /// device.
      /// </summary>
      private static DirectShowUtils utility;
      public static Guid Guid_WDMStreamingMultiplexer;
      /// <summary>
      /// Cleared by the validation callbacks below when an XML validation event fires; nothing in
      /// this class sets them back to true.
      /// </summary>
      public static bool isAnalogueTvTuningXmlFileValid;
      public static bool isDigitalTvTuningXmlFileValid;
      /// <summary>
      /// Must be assigned before any pin-name method runs, since each of them reads IsWindows7
      /// without a null check.
      /// </summary>
      public static OperatingSystemDetector osDetector;

      /// <summary>
      /// Initializes COM on the calling thread; the IntPtr.Zero passed for the reserved argument is
      /// what the API requires.
      /// </summary>
      [DllImport("ole32.dll")]
      private static extern int CoInitialize(IntPtr pvReserved);

      /// <summary>
      /// Balances a CoInitialize made on the same thread; RegisterMCEDlls calls it only after
      /// taking its own CoInitialize path.
      /// </summary>
      [DllImport("ole32.dll")]
      private static extern void CoUninitialize();

      static DirectShowUtils()
      {
         utility = null;
         // Set once here, before any static member is used.
         Guid_WDMStreamingMultiplexer = new Guid("{7A5DE1D3-01A1-452C-B481-4FA2B96271E8}");
      }

      protected DirectShowUtils(CaptureDevice pCD)
      {
         this.pCD = pCD;
      }

      /// <summary>
      /// Returns the shared instance. The first call always creates one, even with a null device.
      /// Later calls with a non-null device replace it, and calls with null return the current one
      /// unchanged. So Instance(null) after Instance(deviceA) still logs to deviceA.
      /// </summary>
      public static DirectShowUtils Instance(CaptureDevice pCD)
      {
         if (utility == null)
         {
            utility = new DirectShowUtils(pCD);
         }
         else if (pCD != null)
         {
            utility = new DirectShowUtils(pCD);
         }

         return utility;
      }

      ~DirectShowUtils()
      {
      }

      /// <summary>
      /// Picks the Windows 7 pin name or the older one from osDetector, then resolves it on the
      /// demultiplexer through GetPin and returns its HRESULT.
      /// </summary>
      public int GetMPEG2DemuxMPEGAudioOutputPin(IBaseFilter pMpeg2Demux, out IPin ppPin)
      {
         string pinName;
         if (osDetector.IsWindows7)
         {
            pinName = Constants.MPEG2_AUDIO_PREVIEW_PIN2;
         }
         else
         {
            pinName = Constants.MPEG2_AUDIO_PREVIEW_PIN;
         }  

         return GetPin(pMpeg2Demux, pinName, out ppPin);
      }

      public int GetMPEG2DemuxMPEGVideoOutputPin(IBaseFilter pMpeg2Demux, out IPin ppPin)
      {
         string pinName;
         if (osDetector.IsWindows7)
         {
            pinName = Constants.MPEG2_VIDEO_PREVIEW_PIN2;
         }
         else
         {
            pinName = Constants.MPEG2_VIDEO_PREVIEW_PIN;
         }  

         return GetPin(pMpeg2Demux, pinName, out ppPin);          
      }

      public int GetMPEG2DemuxTIFOutputPin(IBaseFilter pMpeg2Demux, out IPin ppPin)
      {
         string pinName;
         if (osDetector.IsWindows7)
         {
            pinName = Constants.MPEG2_TIF_PIN2;
         }
         else
         {
            pinName = Constants.MPEG2_TIF_PIN;
         }  

         return GetPin(pMpeg2Demux, pinName, out ppPin);
      }

      /// <summary>
      /// Same OS-based choice as the methods above, for the sections-and-tables pin.
      /// </summary>
      public int GetMPEG2DemuxSectionsAndTablesOutputPin(
         IBaseFilter pMpeg2Demux,
         out IPin ppPin
      )
      {
         string pinName;
         if (osDetector.IsWindows7)
         {
            pinName = Constants.MPEG2_SECTION_TBL_PIN2;
         }
         else
         {
            pinName = Constants.MPEG2_SECTION_TBL_PIN;
         }

         return GetPin(pMpeg2Demux, pinName, out ppPin);
      }

      /// <summary>
      /// General form of the pin-name lookup: each enum value maps to one pin name constant, and
      /// GetPin does the resolving.
      /// </summary>
      public int GetMPEG2OutputPin(
         IBaseFilter pMpeg2Demux, 
         MPEG2_OUTPUT_PINS pinEnum,
         out IPin ppPin
      )
      {
         Logger.LnLog("GetMPEG2OutputPin...");
         Logger.Log(String.Format("MPEG2_OUTPUT_PINS: {0}", Enum.GetName(typeof(MPEG2_OUTPUT_PINS), pinEnum)));

         string pinName;
         // PSI, AVC and AAC_LATM use one name on every OS; the other five cases switch on
         // IsWindows7.
         switch (pinEnum)
         {
            case MPEG2_OUTPUT_PINS.VIDEO_PREVIEW:
               if (osDetector.IsWindows7)
               {
                  pinName = Constants.MPEG2_VIDEO_PREVIEW_PIN2;
               }
               else
               {
                  pinName = Constants.MPEG2_VIDEO_PREVIEW_PIN;
               }
               break;

            case MPEG2_OUTPUT_PINS.AUDIO_PREVIEW:
               if (osDetector.IsWindows7)
               {
                  pinName = Constants.MPEG2_AUDIO_PREVIEW_PIN2;
               }
               else
               {
                  pinName = Constants.MPEG2_AUDIO_PREVIEW_PIN;
               }
               break;
      
            case MPEG2_OUTPUT_PINS.TIF:
               if (osDetector.IsWindows7)
               {
                  pinName = Constants.MPEG2_TIF_PIN2;
               }
               else
               {
                  pinName = Constants.MPEG2_TIF_PIN;
               }
               break;
            
            case MPEG2_OUTPUT_PINS.SECTIONSANDTABLE:
               if (osDetector.IsWindows7)
               {
                  pinName = Constants.MPEG2_SECTION_TBL_PIN2;
               }
               else
               {
                  pinName = Constants.MPEG2_SECTION_TBL_PIN;
               }
               break;
            
            case MPEG2_OUTPUT_PINS.PSI:
               pinName = Constants.PSI_PIN;
               break;
            
            case MPEG2_OUTPUT_PINS.FIFTH:
               if (osDetector.IsWindows7)
               {
                  pinName = Constants.MPEG2_5_PIN2;
               }
               else
               {
                  pinName = Constants.MPEG2_5_PIN;
               }
               break;

            case MPEG2_OUTPUT_PINS.AVC:
               pinName = Constants.H264_VIDEO_PIN;
               break;
      
            case MPEG2_OUTPUT_PINS.AAC_LATM:
               pinName = Constants.AAC_LATM_AUDIO_PIN;
               break;
               
            // An enum value that has no case (for example a cast integer) sets ppPin to null and
            // returns E_INVALIDARG without calling GetPin.
            default:
               ppPin = null;
               return E_INVALIDARG;
         }         
         Logger.Log(String.Format("MPEG-2 Demux output pin name: {0}", pinName));
         Logger.LogLn("GetMPEG2OutputPin done.");

         return GetPin(pMpeg2Demux, pinName, out ppPin);
      }

      public int GetMPEG2DemuxAC3AudioOutputPin(IBaseFilter pMpeg2Demux, out IPin ppPin)
      {
         string pinName = Constants.AC3_PREVIEW_AUDIO_PIN;
         return GetPin(pMpeg2Demux, pinName, out ppPin);
      }

      /// <summary>
      /// Deletes every *.grf file directly inside the folder; subfolders are not searched.
      /// </summary>
      public void RemoveTempGraphFiles(string grfFilePath)
      {
         try 
         {
            string[] all = Directory.GetFiles(grfFilePath, "*.grf");
            for (int j = 0; j < all.Length; j++)
            {
               if (File.Exists(all[j]))
               {
                  // Setting the attributes to Archive alone replaces all others, including
                  // ReadOnly, which would otherwise make File.Delete fail.
                  File.SetAttributes(all[j], FileAttributes.Archive);
                  File.Delete(all[j]);
               }               
            }
         }
         catch(System.Exception se)
         {
            Logger.LogLn(se.ToString());
         }
      }

      /// <summary>
      /// Synchronized on the instance, so lines written from several threads through the same
      /// DirectShowUtils never interleave in DVRLog.
      /// </summary>
      [MethodImpl(MethodImplOptions.Synchronized)]
      public void Log(string msg)
      {
         // Copies the field into a local so the null check and the write both see the same device.
         CaptureDevice pCD = this.pCD;

         if (pCD != null && pCD.DVRLog != null)
         {
            if (msg != null && pCD.DVRLog != null)
            {
               pCD.DVRLog.WriteLine(msg);
            }
         }
      }

      [MethodImpl(MethodImplOptions.Synchronized)]
      public void LnLog(string msg)
      {
         CaptureDevice pCD = this.pCD;

         if (pCD != null && pCD.DVRLog != null)
         {
            if (msg != null && pCD.DVRLog != null)
            {
               pCD.DVRLog.WriteLine(String.Format("\r\n{0}", msg));
            }
         }
      }      

      [MethodImpl(MethodImplOptions.Synchronized)]
      public void LogLn(string msg)
      {
         CaptureDevice pCD = this.pCD;

         if (pCD != null && pCD.DVRLog != null)
         {
           if (msg != null && pCD.DVRLog != null)
           {
              pCD.DVRLog.WriteLine(String.Format("{0}\r\n", msg));
           }
         }
      }

      /// <summary>
      /// Forwards with num set to 1; the four-argument overload does the actual work.
      /// </summary>
      public static int LoadFilter(
         out IBaseFilter pF, 
         ref Guid clsidDeviceClass, 
         string[] possibleNames
      )
      {
         return LoadFilter(out pF, ref clsidDeviceClass, possibleNames, 1);
      }

      /// <summary>
      /// Wraps the single name in a one-element array so that it goes through the same search path
      /// as a list of candidate names.
      /// </summary>
      public static int LoadFilter(
         out IBaseFilter pF, 
         ref Guid clsidDeviceClass,
         string name,
         int num
      )
      {    
         string[] possibleNames = new string[1];
         possibleNames[0] = name;
    
         return LoadFilter(out pF, ref clsidDeviceClass, possibleNames, num);
      }

      /// <summary>
      /// Forwards to the three-argument overload with 0 as its third argument.
      /// </summary>
      public static int LoadVideoCompressor(out IBaseFilter pF, string bstrName)
      {
         return LoadVideoCompressor(out pF, bstrName, 0);
      }

      public void PrintMediaType(AMMediaType amType)
      {
      }

      /// <summary>
      /// Returns the first installed device whose Name contains one of the candidate names.
      /// Candidates are tried in their own order, so the candidate list sets the priority, not the
      /// device order. Example: with candidates {"Tuner B", "Tuner"} and devices {"Tuner A", "Tuner
      /// B"}, the first pass finds "Tuner B". The match is a case-sensitive substring test.
      /// </summary>
      public static DeviceInfo GetInstalledDevice(
         DeviceInfo[] devices, 
         string[] possibleDevices
      )
      {
         // An empty or null device list, a null candidate list and an empty candidate list all
         // give null.
         if (devices == null || devices.Length == 0)
         {
            return null;
         }

         if (possibleDevices != null)
         {
            int possibleDevicesLength = possibleDevices.Length; 
            if (possibleDevicesLength == 0)
            {
               return null;
            }
            else
            {
               for (int j = 0; j < possibleDevices.Length; j++)
               {
                  String possibleName = possibleDevices[j] as String;                  
                  for (int i = 0; i < devices.Length; i++)
                  {
                     DeviceInfo pDevInfo = devices[i];
                     // A device with a null Name, or a null candidate entry, throws here instead
                     // of being skipped.
                     if (pDevInfo.Name.IndexOf(possibleName) != -1)
                     {
                        return pDevInfo;
                     }
                  }                  
               }
               return null;              
            }
         }

         return null;
      }

      /// <summary>
      /// Converts the duration to DirectShow reference time (100-nanosecond units); for example,
      /// 2.5 s becomes 25,000,000. The cast drops any fraction below one unit.
      /// </summary>
      public static long GetVideoFileDurationInReferenceTime(string filename)
      {
         double seconds = GetVideoFileDurationInSeconds(filename);

         return (Int64)(seconds*10000000); // convert seconds to 100 nanoseconds (1 microsecond = 10 reference time)
      }
      
      ///<summary>
      /// Retrieve arraylist of analogue tv channel indexes
      ///</summary>
      public static ArrayList GetAllAnalogueTvTuningInfo(string xmlFilePath)
      {
         // The file is validated first; if validation fails, null comes back, which callers must
         // tell apart from an empty list.
         Logger.Log("Try to get all analogue tv tuning information");
         bool isValid = ValidateAnalogueTvTuningXmlFile(xmlFilePath);
         if (!isValid)
         {
            Logger.Log("AnalogueTvChannel.xml seems corrupted.");
            return null;
         }

         IEnumerator iEnumRoot = null;
         IEnumerator iEnum;
         XmlNodeList xmlList = null;
         XmlNode xmlChildNode = null;
         XmlNode xmlChildNode1 = null;
         XmlAttributeCollection xmlAttribs = null;
         XmlException xe = null;
         Exception ex = null;
         ArrayList channelIndex = new ArrayList();
         // Opened inside the try and closed in the finally, whether or not parsing succeeds.
         XmlTextReader xmlTextReader = null;

         try
         {
            xmlTextReader = new XmlTextReader(xmlFilePath);
            XmlDocument xmlDoc = new XmlDocument();
            // With no resolver, Load does not fetch external DTDs or entities named in the file.
            xmlDoc.XmlResolver = null;
            xmlDoc.Load(xmlFilePath); 

            //Retrieve all Channel[Index = n]
            iEnum = xmlDoc.ChildNodes.GetEnumerator();
            XmlNode xn = null;
            while (iEnum.MoveNext())
            {                              
               xn = iEnum.Current as XmlNode;

               if (xn.NodeType == XmlNodeType.Element)
               {
                  // Only the top-level element named XML_ANLG_ROOT_ELEMENT is read; each of its
                  // child nodes is treated as one channel.
                  if (xn.Name.Equals(Constants.XML_ANLG_ROOT_ELEMENT))
                  {
                     xmlList = xn.ChildNodes; 
                     iEnumRoot = xmlList.GetEnumerator();                                                                       

                     /* Channel[index=n]
                     -------------------
                      Iterator thru list of Channel[index=n] */      
                     while (iEnumRoot.MoveNext())
                     {                                                          
                        xmlChildNode = iEnumRoot.Current as XmlNode;
                        xmlAttribs = xmlChildNode.Attributes;                         
                        // Expects the Index attribute to come first. A child with no attributes,
                        // such as a comment node, gives null here and fails in the Name check that
                        // follows.
                        xmlChildNode1 = xmlAttribs.Item(0) as XmlNode; // This is supposed to be index attribute

                        if (!xmlChildNode1.Name.Equals(Constants.XML_ANLG_ATTR_INDEX))
                        {
                           // This throws a RecorderException; the general catch below then catches
                           // it and throws a new one with the full text, so one bad channel ends
                           // the whole read.
                           HandleRecorderException(E_FAIL, "First attribute of Channel must be Index");
                        }

                        // Index values are kept as strings in document order; duplicates are not
                        // removed.
                        channelIndex.Add(xmlChildNode1.Value);
                     }// iterator EOT
                  }// Channel List               
               }// xn.NodeType=Element
            }// Iterator EOF
         }// try end
         catch (XmlException e)
         {
            xe = e;
            HandleRecorderException(E_FAIL, xe.ToString());
         }
         catch (Exception e)
         {
            ex = e;
            HandleRecorderException(E_FAIL, ex.ToString());
         }
         finally
         {
            if (xmlTextReader != null)
            {
               xmlTextReader.Close();
            }
         }

         return channelIndex;
      }

      /// <summary>
      /// Returns the visible services of every valid network in the DVB-T channel file. It returns
      /// null when the file fails validation; parse errors are rethrown as RecorderException.
      /// </summary>
      public static List<DvbService> GetAllDVBTTuningInfo(string xmlFilePath)
      {
         Logger.LnLog("GetAllDVBTTuningInfo...");
         Logger.Log(String.Format("xml file: {0}", xmlFilePath));
         bool isValid = ValidateDVBTTvTuningXmlFile(xmlFilePath);
         if (!isValid)
         {
            Logger.Log("Either DigitalTvChannel.xml is not found or corrupted.");
            return null;
         }
         
         List<DvbService> dtChannels = new List<DvbService>();
         XmlNodeReader xmlNodeReader = null;
         try
         {
            DvbChannel tuningData = null;
        
            XmlDocument xDoc = new XmlDocument();
            xDoc.XmlResolver = null;
            xDoc.Load(xmlFilePath);
         
            xmlNodeReader = new XmlNodeReader(xDoc);
            // The whole document is deserialized into a DvbChannel object graph, so the element
            // layout must match that type's serialization attributes.
            XmlSerializer serializer = new XmlSerializer(typeof(DvbChannel)); 
            tuningData = serializer.Deserialize(xmlNodeReader) as DvbChannel;      
 
            IEnumerator iEnum = tuningData.DvbNetworks.GetEnumerator();
            while (iEnum.MoveNext())
            {
               DvbNetwork dNtwrk = iEnum.Current as DvbNetwork;
               // Services of a network whose IsValid is false are left out entirely.
               if (dNtwrk.IsValid)
               {
                  IEnumerator iEnum2 = dNtwrk.DvbServices.GetEnumerator();
                  while (iEnum2.MoveNext())
                  {
                     DvbService item = iEnum2.Current as DvbService;
                     // Each service gets a back-reference to its network before the visibility
                     // test, so hidden services carry the link as well.
                     item.DvbNetwork = dNtwrk;
                     if (item.IsVisible)
                     {                     
                        dtChannels.Add(item);                 
                     } 
                  }
               }
            }
            
            return dtChannels;
         }
         catch (XmlException xe)
         {
            HandleRecorderException(E_FAIL, xe.ToString());
         }
         catch (Exception e)
         {
            HandleRecorderException(E_FAIL, e.ToString());
         }
         finally
         {
            if (xmlNodeReader != null)
            {
               xmlNodeReader.Close();
            }
         }

         return null;
      }      

      ///<summary>
      /// Checks to see if the channelIndex is found within the AnalogueTvChannel.xml
      /// false = not found; true = found
      ///</summary>
      /// <param name="xmlFilePath">AnalogueTv xml file path</param>
      /// <param name="channelIndex">Channel[@Index attribute] no to match</param>
      public static bool ValidateAnalogueTvTuningPresetParameters(
                           string xmlFilePath, 
                           string channelIndex
                        )
      {
         // XmlDoc find the first matching channelIndex
         XmlDocument xmlDoc = null;
         if (xmlDoc == null)
         {
            xmlDoc = new XmlDocument();            
            xmlDoc.XmlResolver = null;
            xmlDoc.Load(xmlFilePath);
         }  
      
         IEnumerator iEnum = xmlDoc.ChildNodes.GetEnumerator();         
         while(iEnum.MoveNext())
         {
            XmlNode xn = iEnum.Current as XmlNode;
            
            if (xn.NodeType == XmlNodeType.Element)
            {
               if (xn.Name.Equals(Constants.XML_ANLG_ROOT_ELEMENT))
               {
                  //Iterate thru list of Channel[index=n]                   
                  IEnumerator iEnumRoot = xn.ChildNodes.GetEnumerator();
                  while (iEnumRoot.MoveNext())
                  {
                     XmlNode xmlChildNode = iEnumRoot.Current as XmlNode;
                     XmlAttributeCollection xmlAttribs = xmlChildNode.Attributes;                     
                     XmlNode xmlChildNode1 = xmlAttribs.Item(0) as XmlNode; // This is supposed to be index attribute
                     if (!xmlChildNode1.Name.Equals(Constants.XML_ANLG_ATTR_INDEX))
                     {
                        // Throws at once, so a malformed channel placed before the matching one
                        // stops the search instead of being skipped.
                        HandleRecorderException(E_FAIL, "Channel's first attribute must be Index");
                     }
                     if (xmlChildNode1.Value.Equals(channelIndex))
                     {
                        return true;                  
                     }
                  }// iterator EOT
               }// Channel List               
            }// xn.NodeType=Element
         }// Iterator EOF
      
         return false;
      }

      /// <summary>
      /// ValidationEventHandler callback: any warning or error reported during schema validation
      /// marks the analogue file invalid and logs the message.
      /// </summary>
      public static void OnValidateAnalogueTvTuningXmlFile(Object pSender, ValidationEventArgs pe)
      {    
         Logger.Log(String.Format("Validation Event: {0}", pe.Message));
         isAnalogueTvTuningXmlFileValid = false;
      }

      public static void OnValidateDigitalTvTuningXmlFile(Object pSender, ValidationEventArgs pe)
      {    
         Logger.Log(String.Format("Validation Event: {0}", pe.Message));
         isDigitalTvTuningXmlFileValid = false;
      }

      /// <summary>
      /// Checks a DVB-T tuning request against the channel file. Frequency, ONID, TSID, service ID,
      /// video PID, audio PID and name must all be set; a subtitle PID of 0 is allowed. The network
      /// is found by frequency; inside it, a service must match on ID, video PID, subtitle PID and
      /// name, and on the audio PID of either Audio1 or Ac3. True is returned on the first full
      /// match.
      /// </summary>
      public Boolean ValidateTuningParameters(string xmlFilePath, DvbtParameter dttParam)
      {
         Log("ValidateTuningParameters...");
         Log(dttParam.ToString());

         uint freq = dttParam.Frequency;
         uint networkId = dttParam.OnPID;
         uint tsId = dttParam.TsPID;
         uint serviceId = dttParam.SPID;
         uint videoPID = dttParam.VideoPID;
         uint mpg2AudioPID = dttParam.AudioPID;
         uint subPID = dttParam.SubtitlePID;
         string name = dttParam.SubChannelName;

         // The AC3 case is only logged here; the matching below accepts either audio stream's PID
         // whatever AudioType is.
         if (dttParam.AudioType == AudioEncodingType.ac3)
         {
            Log(string.Format("Validating tuning parameters with AC3 audio pid {0}",
                                    mpg2AudioPID));
         } 

         if (freq == 0 || networkId == 0 || tsId == 0 || serviceId == 0 
             || videoPID == 0 || mpg2AudioPID == 0 || name == null)
         {
            // HandleRecorderException always throws, so an invalid request reaches the caller as a
            // RecorderException.
            HandleRecorderException(E_FAIL, "Invalid DVB-T tuning parameters detected.");
            return false;
         }
   
         XmlDocument xDoc = new XmlDocument();
         xDoc.XmlResolver = null;
         xDoc.Load(xmlFilePath);

         XmlNodeReader xmlNodeReader = new XmlNodeReader(xDoc);
         XmlSerializer serializer = new XmlSerializer(typeof(DvbChannel));
         DvbChannel dvb = serializer.Deserialize(xmlNodeReader) as DvbChannel;         
        
         IEnumerator e = dvb.DvbNetworks.GetEnumerator();
         while (e.MoveNext())
         {   
            DvbNetwork dbNtwrk = e.Current as DvbNetwork;
            if( dbNtwrk != null && dbNtwrk.Frequency == freq )
            {
               // A network whose frequency matches but whose ONID or TSID differs throws; no other
               // network with the same frequency is tried.
               if ( (dbNtwrk.OriginalNetworkId != networkId) 
                  || (dbNtwrk.TransportStreamId != tsId) )
               {
                  Log(String.Format("Invalid ONID [{0}] or TSID [{1}] is detected.",
                                          networkId,
                                          tsId));
                  HandleRecorderException(E_FAIL, "Found invalid ONID/TSID in tuning request parameters!");             
               }

               IEnumerator e1 = dbNtwrk.DvbServices.GetEnumerator();
               while (e1.MoveNext())
               {
                  DvbService srvc = e1.Current as DvbService;
                  if( srvc != null 
                      && srvc.ServiceId == serviceId 
                      && srvc.Video.VideoPid == videoPID 
                      && (srvc.Audio1.AudioPid == mpg2AudioPID || srvc.Ac3.AudioPid == mpg2AudioPID)
                      && srvc.Subtitle.PacketID == subPID
                      && srvc.ServiceName.Equals(name)
                    )
                  {
                     return true;    
                  }
               }
            }
         }

         // Reached when no network has the frequency, or when none of its services matches every
         // field.
         return false;
      }

      public static string GetDllOrAxFileVersion(string filePath)
      {
         FileVersionInfo fv = null;
         
         try
         {
            fv = FileVersionInfo.GetVersionInfo(filePath);
         }
         catch (FileNotFoundException)
         {
            Logger.Log(String.Format("Could not find file {0}", filePath));
            return "";
         }

         String[] parts = new String[7];
         parts[0] = fv.FileMajorPart.ToString();
         parts[1] = ".";
         parts[2] = fv.FileMinorPart.ToString();
         parts[3] = ".";
         parts[4] = fv.FileBuildPart.ToString();
         parts[5] = ".";
         parts[6] = fv.FilePrivatePart.ToString();

         return String.Concat(parts);
      }

      /// <summary>
      /// Logs each line that GetFilterDetails returns for the filter; a null filter throws through
      /// HandleRecorderException before anything is logged.
      /// </summary>
      public static void PrintFilterDetails(IBaseFilter pFilter)
      {
         if (pFilter == null)
         {
            HandleRecorderException(E_NOINTERFACE, "IBaseFilter has a NULL reference.");
         }

         String[] fnames = GetFilterDetails(pFilter);
         for (int i= 0; i< fnames.Length; i++)
         {
            Logger.Log(fnames[i]);
         }         
      }

      /// <summary>
      /// Logs the exception, tries to gather diagnostics, and throws the exception it built. A
      /// failure while gathering diagnostics is only logged, so the caller always gets the
      /// MissingComponentException, never the diagnostic error.
      /// </summary>
      public static void HandleMissingComponentException(int hr, string msg, string missingComponent)
      {
         System.Exception dEx = null;
         MissingComponentException mEx = new MissingComponentException(hr, msg, missingComponent); 
         mEx.HelpLink = Constants.DVR_KB_LINK;
         Logger.Log(mEx.ToString());

                 
         try
         {                     
            GetDvrDiagnosticInfo(null);
         }            
         catch (System.Exception e)
         {
            dEx = e;
            Logger.Log(dEx.ToString());
         }
         
         throw mEx;
      }

      /// <summary>
      /// Central error path for this class: it never returns, so code right after a call to it does
      /// not run.
      /// </summary>
      public static void HandleRecorderException(int hr, string msg)
      {        
         System.Exception dEx = null;
         RecorderException mEx = new RecorderException(hr, msg);
         mEx.HelpLink = Constants.DVR_KB_LINK;
         Logger.Log(mEx.ToString());
                 
         try
         {                     
            GetDvrDiagnosticInfo(null);
         }            
         catch (System.Exception e)
         {
            dEx = e;
            Logger.Log(dEx.ToString());
         }

         throw mEx;
      }

      /// <summary>
      /// Same log, diagnose and throw sequence, carrying the source file name in an
      /// UnsupportedSourceException.
      /// </summary>
      public static void HandleRecorderUnsupportedSourceException(
         int hr, 
         string msg, 
         string sourceFileName
      )
      {
         System.Exception dEx = null;
         UnsupportedSourceException mEx = new UnsupportedSourceException(hr, msg, sourceFileName); 
         mEx.HelpLink = Constants.DVR_KB_LINK;
         Logger.Log(mEx.ToString());
                 
         try
         {                     
            GetDvrDiagnosticInfo(null);
         }            
         catch (System.Exception e)
         {
            dEx = e;
            Logger.Log(dEx.ToString());
         }

         throw mEx;
      }

      public static int CompareFileVersion(
                           String detectedVersion, 
                           String expectedVersion
                        )
      {
         int returnValue = 0;
         String[] detectedParts = detectedVersion.Split(".".ToCharArray());
         String[] expectedParts = expectedVersion.Split(".".ToCharArray());

         int numberOfParts = detectedParts.Length;
         if (numberOfParts != expectedParts.Length)
         {
            HandleRecorderException(E_FAIL, "Length of detected version is different from exptected version.");
         }
 
         if (numberOfParts == 0)
         {
            HandleRecorderException(E_FAIL, "Invalid arguments found when comparing 2 file version numbers.");
         }

         for (int i = 0; i < detectedParts.Length; i++)
         {            
            try
            {
               // A part that is not an integer, such as "1.6.a.0", makes Convert throw; the catch
               // turns that into a RecorderException.
               int detectedPartValue = Convert.ToInt32(detectedParts[i]);
               int expectedPartValue = Convert.ToInt32(expectedParts[i]);
               if (detectedPartValue > expectedPartValue)
               {
                  returnValue = +1;
                  break;
               }
               else if (detectedPartValue < expectedPartValue)
               {
                  returnValue = -1;
                  break;
               }
               else if (i+1 == detectedParts.Length)
               {
                  if (detectedPartValue == expectedPartValue)
                  {
                     returnValue = 0;
                     break;
                  }
               }
            }        
            catch (Exception)
            {
               HandleRecorderException(E_FAIL, 
                                                      "Invalid arguments found when comparing 2 file version numbers.");
            }            
         }

         return returnValue;
      }

      public static string GetCaptureDeviceType(string[] possibleFilterNames)
      {
         return "Unsupported capture device";
      }

      /// <summary>
      /// Maps a DirectX version string to a display name by exact string match; null gives "N/A".
      /// </summary>
      public static string GetDirectXVersionString(string direcXVersionNumber)
      {
         if (direcXVersionNumber == null)
         {
            Logger.Log("DirectXVersionNumber has a NULL reference");
            return "N/A";
         }

         if (direcXVersionNumber.Equals("4.02.0095"))
         {
            return "DirectX 1.0";
         } 
         else if (direcXVersionNumber.Equals("4.03.00.1096"))
         {
            return "DirectX 2.0/2.0a";
         }
         else if (direcXVersionNumber.Equals("4.04.0068"))
         {
            return "DirectX 3.0";
         }
         else if (direcXVersionNumber.Equals("4.04.0069"))
         {
            return "DirectX 3.0a";
         }
         else if (direcXVersionNumber.Equals("4.05.00.0155") 
                  || direcXVersionNumber.Equals("4.05.01.1721")
                  || direcXVersionNumber.Equals("4.05.01.1998")
                  )
         {
            return "DirectX 5.0";
         }
         else if (direcXVersionNumber.Equals("4.06.02.0436"))
         {
            return "DirectX 6.0";
         }
         else if (direcXVersionNumber.Equals("4.07.00.0700"))
         {
            return "DirectX 7.0";
         }
         else if (direcXVersionNumber.Equals("4.07.00.0716"))
         {
            return "DirectX 7.0a";
         }
         else if (direcXVersionNumber.Equals("4.08.00.0400"))
         {
            return "DirectX 8.0";
         } 
         else if (direcXVersionNumber.Equals("4.08.01.0810"))
         {
            return "DirectX 8.1";
         }
         else if (direcXVersionNumber.Equals("4.08.01.0881"))
         {
            return "DirectX 8.1";
         }    
         else if (direcXVersionNumber.Equals("4.09.00.0900") 
                  || direcXVersionNumber.Equals("4.09.0000.0900"))
         {
            return "DirectX 9.0";
         } 
         else if (direcXVersionNumber.Equals("4.09.00.0901") 
                  || direcXVersionNumber.Equals("4.09.0000.0901"))
         {
            return "DirectX 9.0a";
         }
         else if (direcXVersionNumber.Equals("4.09.00.0902") 
                  || direcXVersionNumber.Equals("4.09.0000.0902"))
         {
            return "DirectX 9.0b";
         }
         else if (direcXVersionNumber.Equals("4.09.00.0904") 
                  || direcXVersionNumber.Equals("4.09.0000.0904"))
         {
            return "DirectX 9.0c";
         }
         else
         {
            string[] parts;
            char[] vSeparator = ".".ToCharArray();
            parts = direcXVersionNumber.Split(vSeparator);
            // For an unlisted string with at least four parts, the fourth part is compared as text
            // against "0904". For example, "4.09.00.0905" and "4.09.00.1000" both sort after it
            // and give "DirectX 9.0C above"; a three-part string gives "Unknown DirectX version".
            if (parts.Length > 3 && parts[3] != null && parts[3].CompareTo("0904") > 0)
            {
               return "DirectX 9.0C above";
            }
            return "Unknown DirectX version";
         }
      }

      /// <summary>
      /// Switches the five filter files from the application folder's copies back to the system
      /// folder's copies. All ten files are checked first, so a missing one throws before any
      /// registration changes. Then the application-folder copies are unregistered and the system
      /// copies registered, in that order.
      /// </summary>
      public static void UnRegisterMCEDlls()
      {
         Logger.Log("\r\nMCE dlls are registered and there are no dvbt capture cards left in use, unregister MCE dlls now...");

         int hr;
         
         string mPSISI_SDll, mPSISI_RDll, mBDAnpDll, mSplitterDll, mSectionDll;
         mSectionDll = System.Environment.SystemDirectory + @"\" + Constants.MPEG2_SECTION_TABLE_AX;
         if (!File.Exists(mSectionDll))
         {
            HandleRecorderException(E_FAIL, 
                                             String.Format("Could not find {0}", mSectionDll));
         }

         mSplitterDll = System.Environment.SystemDirectory + @"\" + Constants.MPEG2_SPLITTER_AX;
         if (!File.Exists(mSplitterDll))
         {
            HandleRecorderException(E_FAIL, 
                                             String.Format("Could not find {0}", mSplitterDll));
         }

         mBDAnpDll = System.Environment.SystemDirectory + @"\" + Constants.BDA_NETWORK_PROVIDER_AX;
         if (!File.Exists(mBDAnpDll))
         {
            HandleRecorderException(E_FAIL, 
                                             String.Format("Could not find {0}", mBDAnpDll));
         }

         mPSISI_SDll = System.Environment.SystemDirectory + @"\" + Constants.MPEG2_SI_PSI_PARSER_DLL;
         if (!File.Exists(mPSISI_SDll))
         {
            HandleRecorderException(E_FAIL, 
                                             String.Format("Could not find {0}", mPSISI_SDll));
         }

         mPSISI_RDll = System.Environment.SystemDirectory + @"\" + Constants.MPEG2_TIF_AX;
         if (!File.Exists(mPSISI_RDll))
         {
            HandleRecorderException(E_FAIL, 
                                             String.Format("Could not find {0}", mPSISI_RDll));
         }

         string dvrFolderMSectionDll = System.AppDomain.CurrentDomain.BaseDirectory 
                                  + @"\" + Constants.MPEG2_SECTION_TABLE_AX;
         if (!File.Exists(dvrFolderMSectionDll))
         {
            HandleRecorderException(E_FAIL, 
                                             String.Format("Could not find {0}", dvrFolderMSectionDll));
         }

         string dvrFolderMSplitterDll = System.AppDomain.CurrentDomain.BaseDirectory 
                                                  + @"\" + Constants.MPEG2_SPLITTER_AX;
         if (!File.Exists(dvrFolderMSplitterDll))
         {
            HandleRecorderException(E_FAIL, 
                                             String.Format("Could not find {0}", dvrFolderMSplitterDll));
         }

         string dvrFolderMBDAnpDll = System.AppDomain.CurrentDomain.BaseDirectory 
                                              + @"\" + Constants.BDA_NETWORK_PROVIDER_AX;
         if (!File.Exists(dvrFolderMBDAnpDll))
         {
            HandleRecorderException(E_FAIL, 
                                             String.Format("Could not find {0}", dvrFolderMBDAnpDll));
         }

         string dvrFolderMPSISI_SDll = System.AppDomain.CurrentDomain.BaseDirectory 
                              + @"\" + Constants.MPEG2_SI_PSI_PARSER_DLL;
         if (!File.Exists(dvrFolderMPSISI_SDll))
         {
            HandleRecorderException(E_FAIL, 
                                             String.Format("Could not find {0}", dvrFolderMPSISI_SDll));
         }

         string dvrFolderMPSISI_RDll = System.AppDomain.CurrentDomain.BaseDirectory 
                                                + @"\" + Constants.MPEG2_TIF_AX;
         if (!File.Exists(dvrFolderMPSISI_RDll))
         {
            HandleRecorderException(E_FAIL, 
                                             String.Format("Could not find {0}", dvrFolderMPSISI_RDll));
         }

         Logger.Log("Start to unregister mpeg2data.ax mpg2splt.ax, msdvbnp.ax, psisdecd.dll and psisrndr.ax in DVR diretory");

         // The result of each unregister call is not checked, so these steps go ahead even if one
         // of them fails.
         UnRegisterDll(dvrFolderMSectionDll);
         Logger.Log("mpeg2data.ax in DVR diretory is unregistered");

         UnRegisterDll(dvrFolderMSplitterDll);
         Logger.Log("mpeg2split.ax in DVR diretory is unregistered");

         UnRegisterDll(dvrFolderMBDAnpDll);
         Logger.Log("msdvbnp.ax in DVR diretory is unregistered");

         UnRegisterDll(dvrFolderMPSISI_SDll);
         Logger.Log("psisdecd.dll in DVR diretory is unregistered");

         UnRegisterDll(dvrFolderMPSISI_RDll);
         Logger.Log("psisrndr.ax in DVR diretory is unregistered");

         Logger.Log("\r\nStart to register mpeg2data.ax mpg2splt.ax, msdvbnp.ax, psisdecd.dll and psisrndr.ax in system32 diretory");

         // Each registration that fails throws at once; copies registered before it stay
         // registered.
         hr = RegisterDll(mSectionDll);
         if (hr != 0)
         {
            HandleRecorderException(hr, 
               String.Format("Could not register MCE dll: [{0}]", mSectionDll));
         }          
         Logger.Log("mpeg2data.ax in system32 diretory is registered");
         
         hr = RegisterDll(mSplitterDll);
         if (hr != 0)
         {
            HandleRecorderException(hr,
               String.Format("Could not register MCE dll: [{0}]", mSplitterDll)); 
         }          
         Logger.Log("mpg2splt.ax in system32 diretory is registered");

         hr = RegisterDll(mBDAnpDll);
         if (hr != 0)
         {
            HandleRecorderException(hr, 
               String.Format("Could not register MCE dll: [{0}]", mBDAnpDll));
         } 
         Logger.Log("msdvbnp.ax in system32 diretory is registered");
                
         hr = RegisterDll(mPSISI_SDll);
         if (hr != 0)
         {
            HandleRecorderException(hr, 
               String.Format("Could not register MCE dll: [{0}]", mPSISI_SDll));
         }
         Logger.Log("psisdecd.dll in system32 diretory is registered");        
         
         hr = RegisterDll(mPSISI_RDll);
         if (hr != 0)
         {
            HandleRecorderException(hr,
               String.Format("Could not register MCE dll: [{0}]", mPSISI_RDll));
         }           
         Logger.Log("psisrndr.dll in system32 diretory is registered");
      }

      /// <summary>
      /// Registers a COM server by late-bound invocation of its DllRegisterServer export, through
      /// the type built by CreateDllRegType. It returns that call's HRESULT as an int: a non-zero
      /// value is logged and returned without throwing, and 0 logs the file version and returns 0.
      /// </summary>
      public static int RegisterDll(string dllPath)
      {
         System.Type oType = CreateDllRegType (dllPath);
         int hr = System.Convert.ToInt32(
                     oType.InvokeMember("DllRegisterServer",
                                        System.Reflection.BindingFlags.InvokeMethod,
                                        null,
                                        System.Activator.CreateInstance(oType),
                                        null)
                      );
         // On failure no version is read, so a missing file at this point is reported only by the
         // returned HRESULT.
         if (hr != 0)
         {
            Logger.Log(String.Format("Could not register {0}, hr = {1}", dllPath, hr));
            return hr;
         }

         FileVersionInfo fv = null;
         try
         {
            fv = FileVersionInfo.GetVersionInfo(dllPath); 
         }
         catch (FileNotFoundException fe)
         {
            HandleRecorderException(E_FAIL, fe.ToString());
         }
            
         // Same "major.minor.build.private" format as GetDllOrAxFileVersion, used only for the log
         // line.
         String[] parts = new String[7];
         parts[0] = fv.FileMajorPart.ToString();
         parts[1] = ".";
         parts[2] = fv.FileMinorPart.ToString();
         parts[3] = ".";
         parts[4] = fv.FileBuildPart.ToString();
         parts[5] = ".";
         parts[6] = fv.FilePrivatePart.ToString();
         String version = String.Concat(parts);

         Logger.Log(String.Format("Successfully registered a dll, [path = {0}, version = {1}]",                     
                                             dllPath,
                                             version));
         return 0;
      }

      /// <summary>
      /// Reverse of UnRegisterMCEDlls: it checks that all ten files exist, unregisters the system
      /// folder's copies, then registers the application folder's copies. Any missing file or
      /// failed registration throws a RecorderException.
      /// </summary>
      public static void RegisterMCEDlls()
      {
         Logger.Log("\r\nMCE dlls are not registered and one dvbt capture card is in use, register MCE dlls now...");

         int hr;
         string mPSISI_SDll, mPSISI_RDll, mBDAnpDll, mSplitterDll, mSectionDll;
         mSectionDll = System.Environment.SystemDirectory + @"\" + Constants.MPEG2_SECTION_TABLE_AX;
         if (!File.Exists(mSectionDll))
         {
            HandleRecorderException(E_FAIL, 
                                             String.Format("Could not find {0}", mSectionDll));
         }

         mSplitterDll = System.Environment.SystemDirectory + @"\" + Constants.MPEG2_SPLITTER_AX;
         if (!File.Exists(mSplitterDll))
         {
            HandleRecorderException(E_FAIL, 
                                             String.Format("Could not find {0}", mSplitterDll));
         }

         mBDAnpDll = System.Environment.SystemDirectory + @"\" + Constants.BDA_NETWORK_PROVIDER_AX;
         if (!File.Exists(mBDAnpDll))
         {
            HandleRecorderException(E_FAIL, 
                                             String.Format("Could not find {0}", mBDAnpDll));
         }

         mPSISI_SDll = System.Environment.SystemDirectory + @"\" + Constants.MPEG2_SI_PSI_PARSER_DLL;
         if (!File.Exists(mPSISI_SDll))
         {
            HandleRecorderException(E_FAIL, 
                                             String.Format("Could not find {0}", mPSISI_SDll));
         }

         mPSISI_RDll = System.Environment.SystemDirectory + @"\" + Constants.MPEG2_TIF_AX;
         if (!File.Exists(mPSISI_RDll))
         {
            HandleRecorderException(E_FAIL, 
                                             String.Format("Could not find {0}", mPSISI_RDll));
         }

         string dvrFolderMSectionDll = System.AppDomain.CurrentDomain.BaseDirectory 
                                  + @"\" + Constants.MPEG2_SECTION_TABLE_AX;
         if (!File.Exists(dvrFolderMSectionDll))
         {
            HandleRecorderException(E_FAIL, 
                                             String.Format("Could not find {0}", dvrFolderMSectionDll));
         }

         string dvrFolderMSplitterDll = System.AppDomain.CurrentDomain.BaseDirectory 
                                                  + @"\" + Constants.MPEG2_SPLITTER_AX;
         if (!File.Exists(dvrFolderMSplitterDll))
         {
            HandleRecorderException(E_FAIL, 
                                             String.Format("Could not find {0}", dvrFolderMSplitterDll));
         }

         string dvrFolderMBDAnpDll = System.AppDomain.CurrentDomain.BaseDirectory 
                                              + @"\" + Constants.BDA_NETWORK_PROVIDER_AX;
         if (!File.Exists(dvrFolderMBDAnpDll))
         {
            HandleRecorderException(E_FAIL, 
                                             String.Format("Could not find {0}", dvrFolderMBDAnpDll));
         }

         string dvrFolderMPSISI_SDll = System.AppDomain.CurrentDomain.BaseDirectory 
                              + @"\" + Constants.MPEG2_SI_PSI_PARSER_DLL;
         if (!File.Exists(dvrFolderMPSISI_SDll))
         {
            HandleRecorderException(E_FAIL, 
                                             String.Format("Could not find {0}", dvrFolderMPSISI_SDll));
         }

         string dvrFolderMPSISI_RDll = System.AppDomain.CurrentDomain.BaseDirectory 
                                                + @"\" + Constants.MPEG2_TIF_AX;
         if (!File.Exists(dvrFolderMPSISI_RDll))
         {
            HandleRecorderException(E_FAIL, 
                                             String.Format("Could not find {0}", dvrFolderMPSISI_RDll));
         }

         Logger.Log("Start to unregister mpeg2data.ax mpg2splt.ax, msdvbnp.ax, psisdecd.dll and psisrndr.ax in system32 diretory");

         UnRegisterDll(mSectionDll);
         Logger.Log("mpeg2data.ax in system32 diretory is unregistered");

         UnRegisterDll(mSplitterDll);
         Logger.Log("mpg2splt.ax in system32 diretory is unregistered");

         UnRegisterDll(mBDAnpDll);
         Logger.Log("msdvbnp.ax in system32 diretory is unregistered");

         UnRegisterDll(mPSISI_SDll);
         Logger.Log("psisdecd.dll in system32 diretory is unregistered");

         UnRegisterDll(mPSISI_RDll);
         Logger.Log("psisrndr.dll in system32 diretory is unregistered");

         bool needCInitializeCOM = false;

         Logger.Log("\r\nStart to register mpeg2data.ax mpg2splt.ax, msdvbnp.ax, psisdecd.dll and psisrndr.ax in DVR diretory");

         // If the first registration fails, COM is initialized on this thread and that
         // registration is tried once more; only a second failure throws.
         if (RegisterDll(dvrFolderMSectionDll) != 0)
         {
            CoInitialize(IntPtr.Zero);

            //Try again after initializing com
            hr = RegisterDll(dvrFolderMSectionDll);
            if (hr != 0)
            {
               HandleRecorderException(hr, 
                  String.Format("Could not register MCE dll: [{0}]", 
                  dvrFolderMSectionDll));
            }
            // Records that this method made the CoInitialize call, so it alone makes the balancing
            // CoUninitialize at the end.
            needCInitializeCOM = true;
         }
         Logger.Log("mpeg2data.ax in DVR diretory is registered");

         hr = RegisterDll(dvrFolderMSplitterDll);
         if (hr != 0)
         {
            HandleRecorderException(hr, 
               String.Format("Could not register MCE dll: [{0}]", 
               dvrFolderMSplitterDll));
         }
         Logger.Log("mpeg2split.ax in DVR diretory is registered");

         hr = RegisterDll(dvrFolderMBDAnpDll);
         if (hr != 0)
         {
            HandleRecorderException(hr,
               String.Format("Could not register MCE dll: [{0}]", 
               dvrFolderMBDAnpDll));
         }         
         Logger.Log("msdvbnp.ax in DVR diretory is registered");

         hr = RegisterDll(dvrFolderMPSISI_SDll);
         if (hr != 0)
         {
            HandleRecorderException(hr,
               String.Format("Could not register MCE dll: [{0}]", 
                              dvrFolderMPSISI_SDll));
         }   
         Logger.Log("psisdecd.dll in DVR diretory is registered");        

         hr = RegisterDll(dvrFolderMPSISI_RDll);
         if (hr != 0)
         {
            HandleRecorderException(hr,
               String.Format("Could not register MCE dll: [{0}]", 
                              dvrFolderMPSISI_RDll));
         }  
         Logger.Log("psisrndr.ax in DVR diretory is registered\r\n");        

         // Reached only when every registration succeeded; an exception thrown after the
         // CoInitialize above leaves the method before this call.
         if (needCInitializeCOM)
         {
            CoUninitialize();
         }
      }

      /// <summary>
      /// Formats a time in 100-nanosecond units as "hh:mm:ss.mmm". Example: 37,234,560,000 gives
      /// 3723 seconds, 62 minutes and 1 hour; the remainders are 2 minutes, 3 seconds and 3,723,456
      /// ms minus 3,723,000 = 456, so the result is "01:02:03.456". Hours are not capped, so 100 or
      /// more hours give three digits.
      /// </summary>
      public static string FormatNanoSeconds(long value)
      {
         int seconds = (int)(value / 10000000);
         int minutes = seconds/60;
         int hours = minutes/60;

         long ms = value / 10000;
         // Integer division removes the whole seconds, leaving only the millisecond remainder from
         // 0 to 999.
         ms = ms - ms/1000*1000;
         hours = minutes/60;
         minutes = minutes - hours*60;
         // Reduces seconds and minutes to 0 to 59 only after hours has been worked out from the
         // full minute count.
         seconds = seconds - seconds/60*60;
         String[] parts = new String[4];
         parts[0] = hours.ToString().PadLeft(2,'0');
         parts[1] = minutes.ToString().PadLeft(2,'0');
         parts[2] = seconds.ToString().PadLeft(2,'0');
         parts[3] = ms.ToString().PadLeft(3,'0');

         return String.Format("{0}:{1}:{2}.{3}", parts);
      }
   }// class DirectShowUtils
}// namespace CaptureAndConvert.Utilities
