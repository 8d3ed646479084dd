/*
 * Data types for TV tuning and DVB-T program guides. TvChannel is a channel record saved to and
 * loaded from binary streams, and its Save and Load must mirror each other field for field.
 * DVBTEventList writes one Channel element from its DvbtParam, then one Program element per event.
 * ScanEPGThread packs five scan arguments into a private object whose method becomes a new
 * thread's entry point.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Threading;

using System.Xml;
using System.Xml.Schema;
using System.Xml.XPath;
using System.Xml.Serialization;

using DirectShowLib;
using CvFilterCommon;

namespace CaptureAndConvert.Graphs
{
    public class TvChannel
    {
        public string Name;
        public int CountryCode;
        public int Frequency;
        public int AudioSubchannel;
        public int VideoSubchannel;
        public int TuningFlags;

        public TvChannel(string name, int countryCode, int frequency, int audioSubchannel,
           int videoSubchannel, int tuningFlags)
        {
            Name = name;
            CountryCode = countryCode;
            Frequency = frequency;
            AudioSubchannel = audioSubchannel;
            VideoSubchannel = videoSubchannel;
            TuningFlags = tuningFlags;
        }

        /// <summary>
        /// Writes VideoSubchannel before AudioSubchannel, the reverse of the constructor's
        /// parameter order. Load reads in this same order, so the two methods must change together.
        /// BinaryWriter.Write throws on a null Name.
        /// </summary>
        public void Save(BinaryWriter bw)
        {
            bw.Write(Name);
            bw.Write(CountryCode);
            bw.Write(Frequency);
            bw.Write(VideoSubchannel);
            bw.Write(AudioSubchannel);
            bw.Write(TuningFlags);
        }

        /// <summary>
        /// Reads what Save wrote: a length-prefixed string followed by five 32-bit ints, 20 bytes
        /// after the name. Data written in a different field order loads into the wrong fields
        /// without any error.
        /// </summary>
        public void Load(BinaryReader br)
        {
            Name = br.ReadString();
            CountryCode = br.ReadInt32();
            Frequency = br.ReadInt32();
            VideoSubchannel = br.ReadInt32();
            AudioSubchannel = br.ReadInt32();
            TuningFlags = br.ReadInt32();
        }
    }

    [Serializable()] //以下定义为可序列化  
    [XmlRoot("EPG")]
    public class DVBTEventList : List<DVBTEvent>, IXmlSerializable
    {
        private DvbtParameter dvbtParam;
        public DvbtParameter DvbtParam
        {
            set { dvbtParam = value; }
            get { return dvbtParam; }
        }

        #region IXmlSerializable 成员 (接口)  
        public XmlSchema GetSchema()
        {
            return null;
        }
        public void ReadXml(XmlReader reader)
        {
        }
        /// <summary>
        /// When XmlSerializer writes this list, this method fills the EPG root. It first writes a
        /// Channel element holding bandwidth, frequency, ONID, TSID, SID and subchannel name from
        /// DvbtParam, then the events. DvbtParam must be set before serializing because all Channel
        /// values come from it.
        /// </summary>
        public void WriteXml(XmlWriter writer)
        {
            try
            {
                writer.WriteStartElement("Channel");

                uint bw = dvbtParam.Bandwidth;
                writer.WriteElementString("Bandwidth", bw.ToString());
                uint freq = dvbtParam.Frequency;
                writer.WriteElementString("Frequency", freq.ToString());
                uint tONID = dvbtParam.OnPID;
                writer.WriteElementString("ONID", tONID.ToString());
                uint tTSID = dvbtParam.TsPID;
                writer.WriteElementString("TSID", tTSID.ToString());
                uint tSPID = dvbtParam.SPID;
                writer.WriteElementString("SID", tSPID.ToString());
                writer.WriteElementString("SubChannel", dvbtParam.SubChannelName);

                writer.WriteEndElement();

                // Null entries in the list are skipped rather than written as empty Program
                // elements.
                foreach (DVBTEvent sgObj in this)
                {
                    DVBTEvent sg = sgObj as DVBTEvent;
                    if (sg == null)
                        continue;
                    SetUpValuesForSerialization(sg, writer);
                }
            }
            catch (Exception)
            {
                throw;
            }
        }
        #endregion

        /// <summary>
        /// Each event becomes one Program element. Timestamps are written as plain decimal numbers.
        /// The local DateTime values use ToString with the current culture, so the StartTime and
        /// StopTime text varies with regional settings.
        /// </summary>
        private void SetUpValuesForSerialization(DVBTEvent sg, XmlWriter writer)
        {
            writer.WriteStartElement("Program");

            writer.WriteElementString("ID", sg.ID);
            writer.WriteElementString("Title", sg.Title);
            writer.WriteElementString("Description", sg.ShortDescription);

            long stutc = sg.UtcStartTimeStamp;
            writer.WriteElementString("StartTimeStamp", stutc.ToString());

            DateTime stlocal = sg.LocalStartTime;
            writer.WriteElementString("StartTime", stlocal.ToString());

            long sputc = sg.UtcStopTimeStamp;
            writer.WriteElementString("StopTimeStamp", sputc.ToString());

            DateTime splocal = sg.LocalStopTime;
            writer.WriteElementString("StopTime", splocal.ToString());

            writer.WriteEndElement();
        }
    }
}

public class ScanEPGThread
{
    public delegate void Start(int frequency, int bandwidth, int onid, int tsid, int sid);

    private int frequency;
    private int bandwidth;
    private int onid;
    private int tsid;
    private int sid;

    public ScanEPGThread(int frequency, int bandwidth, int onid, int tsid, int sid)
    {
        this.frequency = frequency;
        this.bandwidth = bandwidth;
        this.onid = onid;
        this.tsid = tsid;
        this.sid = sid;
    }


    /// <summary>
    /// Returns the thread unstarted, so the caller must call Start. The five values are copied into
    /// Args at this point, so later changes to the caller's variables do not reach the callback.
    /// </summary>
    public static Thread CreateThread(Start s, int frequency, int bandwidth, int onid, int tsid,
       int sid)
    {
        Args a = new Args();
        a.frequency = frequency;
        a.bandwidth = bandwidth;
        a.onid = onid;
        a.tsid = tsid;
        a.sid = sid;
        a.s = s;
        return new Thread(new ThreadStart(a.Work));
    }

    private class Args
    {
        public int frequency;
        public int bandwidth;
        public int onid;
        public int tsid;
        public int sid;
        public Start s;
        public void Work()
        {
            s(frequency, bandwidth, onid, tsid, sid);
        }
    }
}
