/*
 * Holds one EPG event of a DVB-T service: four numeric identifiers, title and descriptions,
 * categories, and UTC and local start and stop times. XML serialisation writes only the title,
 * short description, local start and stop times, Unix-second timestamps derived from the UTC
 * times, and a composed ID, since the remaining properties carry XmlIgnore. CompareTo and Equals
 * both look only at the local start time, so sorting puts the earliest event first. The two static
 * time limits are shared by every instance and are read by the two static predicates, so they must
 * be assigned before those predicates are used as filters.
 */
namespace CaptureAndConvert.Graphs
{
    using System;
    using System.Runtime.InteropServices;
    using Microsoft.VisualC;

    using System.Xml;
    using System.Xml.Serialization;


    /// <summary>
    /// An EPG event of a DVB-T service. Events sort by local start time
    /// and can be serialised to XML.
    /// </summary>

    #region DVBTEvent
    [Serializable]
    public class DVBTEvent : IComparable
    {
        private ushort originalNetworkID;
        private ushort transportStreamID;
        private ushort serviceID;
        private ushort eventID;
        private String title;
        private String shortDescription;
        private String extendedDescription;
        private DateTime utcStartTime;
        private DateTime utcStopTime;
        private DateTime localStartTime;
        private DateTime localStopTime;
        /// <summary>
        /// Shared by all events and left at the default DateTime (zero ticks) until assigned; with
        /// that default, EPGStartTimeLaterThan accepts every event, while EPGStopTimeEarlierThan
        /// accepts only events whose local stop time is also the default.
        /// </summary>
        public static DateTime EPGStartTimeLimit = new DateTime();
        public static DateTime EPGStopTimeLimit = new DateTime();
        private String mainCategory;
        private String subCategory;
        private String id;

        private long utcStartTimeStamp;
        private long utcStopTimeStamp;

        [XmlIgnoreAttribute]
        public String SubCategory
        {
            get
            {
                return this.subCategory;
            }
            set
            {
                this.subCategory = value;
            }
        }

        [XmlIgnoreAttribute]
        public String MainCategory
        {
            get
            {
                return this.mainCategory;
            }
            set
            {
                this.mainCategory = value;
            }
        }

        /// <summary>
        /// Original network ID, used in ID().
        /// </summary>
        /// <see cref="ID"/>
        [XmlIgnoreAttribute]
        public ushort OriginalNetworkID
        {
            set { this.originalNetworkID = value; }
            get { return this.originalNetworkID; }
        }

        /// <summary>
        /// Transport stream ID, used in ID().
        /// </summary>
        /// <see cref="ID"/>
        [XmlIgnoreAttribute]
        public ushort TransportStreamID
        {
            set { this.transportStreamID = value; }
            get { return this.transportStreamID; }
        }
        /// <summary>
        /// Service ID of the station, used in ID().
        /// </summary>
        [XmlIgnoreAttribute]
        public ushort ServiceID
        {
            get
            {
                return this.serviceID;
            }
            set
            {
                this.serviceID = value;
            }
        }

        [XmlIgnoreAttribute]
        public ushort EventID
        {
            set
            {
                this.eventID = value;
            }
            get
            {
                return this.eventID;
            }
        }

        [XmlIgnoreAttribute]
        public String ExtendedDescription
        {
            get
            {
                return extendedDescription;
            }
            set
            {
                this.extendedDescription = value;
            }
        }
        [XmlIgnoreAttribute]
        public DateTime UtcStopTime
        {
            get
            {
                return utcStopTime;
            }
            set
            {
                this.utcStopTime = value;
            }
        }
        [XmlIgnoreAttribute]
        public DateTime UtcStartTime
        {
            get
            {
                return utcStartTime;
            }
            set
            {
                this.utcStartTime = value;
            }
        }

        /// <summary>
        /// Local stop time, serialised as StopTime.
        /// </summary>
        [XmlElement(ElementName = "StopTime")]
        public DateTime LocalStopTime
        {
            get
            {
                return localStopTime;
            }
            set
            {
                this.localStopTime = value;
            }
        }

        [XmlElement(ElementName = "StopTimeStamp")]
        public long UtcStopTimeStamp
        {
            get
            {
                // Counts whole seconds from 1970-01-01 by subtracting raw ticks, so the Kind of
                // utcStopTime is never consulted; integer division truncates toward zero, e.g. a
                // stop at 1970-01-01 00:01:30.5 gives 90, and a time before 1970 gives a negative
                // value.
                DateTime epoch = new DateTime(1970, 1, 1, 0, 0, 0);
                DateTime unix = epoch;
                return (this.utcStopTime.Ticks - unix.Ticks) / TimeSpan.TicksPerSecond;
            }
            // The value is discarded, so reading XML back does not restore UtcStopTime; the
            // timestamp is only ever computed from utcStopTime.
            set
            {
                // Ignore.
            }
        }

        [XmlElement(ElementName = "StartTime")]
        public DateTime LocalStartTime
        {
            get
            {
                return localStartTime;
            }
            set
            {
                this.localStartTime = value;
            }
        }

        [XmlElement(ElementName = "StartTimeStamp")]
        public long UtcStartTimeStamp
        {
            get
            {
                // Same derivation as UtcStopTimeStamp but from utcStartTime, e.g. a start at
                // 1970-01-02 00:00:00 gives 86400.
                DateTime epoch = new DateTime(1970, 1, 1, 0, 0, 0);
                DateTime unix = epoch;
                return (this.utcStartTime.Ticks - unix.Ticks) / TimeSpan.TicksPerSecond;
            }
            // Discards the value, so deserialising leaves UtcStartTime at whatever it already
            // held.
            set
            {
                // Ignore.
            }
        }

        /// <summary>
        /// Serialised as Description.
        /// </summary>
        [XmlElement(ElementName="Description")]
        public String ShortDescription
        {
            get
            {
                return shortDescription;
            }
            set
            {
                this.shortDescription = value;
            }
        }

        [XmlElement(ElementName = "Title")]
        public String Title
        {
            get
            {
                return title;
            }
            set
            {
                this.title = value;
            }
        }

        /// <summary>
        /// The Unique ID of this event, built from the network, transport stream,
        /// service and event IDs.
        /// </summary>
        /// <see cref="OriginalNetworkID"/>
        /// <see cref="TransportStreamID"/>
        /// <see cref="ServiceID"/>
        /// <see cref="EventID"/>
        [XmlElement(ElementName="ID")]
        public String ID
        {
            get
            {
                // Joins the network, transport stream, service and event IDs with colons, e.g.
                // values 1, 2, 3 and 4 give "1:2:3:4"; the getter never reads the id field, so it
                // always reflects the current four IDs.
                return this.originalNetworkID.ToString() + ":" +
                    this.transportStreamID.ToString() + ":" +
                    this.serviceID.ToString() + ":" +
                    this.eventID.ToString();
            }
            set
            {
                // Stores into id, which the getter ignores, so an ID read back from XML is
                // replaced by the composed value on the next get.
                this.id = value;
            }
        }

        #region Constructors

        /// <summary>
        /// Strings start empty and both categories start as "Undefined Content", so category text
        /// is never null unless a caller sets it to null; all DateTime fields stay at their
        /// defaults.
        /// </summary>
        public DVBTEvent()
        {
            this.originalNetworkID = 0;
            this.transportStreamID = 0;
            this.serviceID = 0;
            this.eventID = 0;
            String defaultString = "";
            this.title = defaultString;
            this.shortDescription = defaultString;
            this.extendedDescription = defaultString;
            String undefined = "Undefined Content";
            this.mainCategory = undefined;
            this.subCategory = undefined;
            this.id = defaultString;
            this.utcStartTimeStamp = 0;
            this.utcStopTimeStamp = 0;
        }

        #endregion

        #region IComparable members
        /// <summary>
        /// This CompareTo explicity compares and sorts by DateTime. Therefore DateTime
        /// is will be sorted with LOWEST TIME/DATE first in Collection.Sort
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public virtual int CompareTo(object obj)
        {
            try
            {
                // A null or non-DVBTEvent argument falls through to the final return 0, so it
                // ranks equal to this event rather than throwing.
                DVBTEvent epgItem = obj as DVBTEvent;
                if (epgItem != null)
                {
                    // Ordering uses only local start ticks, so two events on different services
                    // that start at the same moment compare as 0 and their relative order after a
                    // sort is not determined by this method.
                    if (this.localStartTime.Ticks < epgItem.localStartTime.Ticks)
                        return -1;
                    if (this.localStartTime.Ticks > epgItem.localStartTime.Ticks)
                        return 1;
                    return 0;
                }
            }
            catch (Exception)
            {
            }
            return 0;
        }
        #endregion


        /// <summary>
        /// Marshals the bool result as a single byte when the method is called across an interop
        /// boundary.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool Equals(object obj)
        {
            try
            {
                DVBTEvent epgItem = obj as DVBTEvent;
                if (epgItem != null)
                {
                    // Events are equal when they start at the same local time.
                    if (this.localStartTime.Ticks == epgItem.localStartTime.Ticks)
                    {
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
            }
            catch (Exception)
            {
                // Any exception while comparing yields false instead of propagating.
                return false;
            }
            return false;
        }

        public override string ToString()
        {
            // Builds thirteen labelled lines, one per field, in the same order as the field
            // declarations apart from the title and descriptions.
            String[] strs = new String[13];
            // Each label is padded to 25 characters so every value starts in column 26 and the
            // values line up.
            strs[0] = ("ONID:").PadRight(25) + this.originalNetworkID.ToString();
            strs[1] = ("TSID:").PadRight(25) + this.transportStreamID.ToString();
            strs[2] = ("SID:").PadRight(25) + this.serviceID.ToString();
            strs[3] = ("Event ID:").PadRight(25) + this.eventID.ToString();
            strs[4] = ("Title:").PadRight(25) + this.title;
            strs[5] = ("Short Description:").PadRight(25) + this.shortDescription;
            strs[6] = ("Extended Description:").PadRight(25) + this.extendedDescription;
            strs[7] = ("UTC Start Time:").PadRight(25) + this.utcStartTime.ToString();
            strs[8] = ("Local Start Time:").PadRight(25) + this.localStartTime.ToString();
            strs[9] = ("UTC Stop Time:").PadRight(25) + this.utcStopTime.ToString();
            strs[10] = ("Local Stop Time:").PadRight(25) + this.localStopTime.ToString();
            strs[11] = ("Main Category:").PadRight(25) + this.mainCategory;
            strs[12] = ("Sub Category:").PadRight(25) + this.subCategory;
            // The string array binds to the params object array, so each element fills one
            // placeholder; every line is preceded by CRLF, so the text starts with a line break
            // and ends without one.
            return String.Format("\r\n{0}\r\n{1}\r\n{2}\r\n{3}\r\n{4}\r\n{5}\r\n{6}\r\n{7}\r\n{8}\r\n{9}\r\n{10}\r\n{11}\r\n{12}"
                                , strs
            );
        }

        #region Static methods
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool EPGStartTimeLaterThan(DVBTEvent epgEvent)
        {
            // The comparison is inclusive: an event starting exactly at EPGStartTimeLimit passes,
            // e.g. a limit of 18:00 accepts an 18:00 start and rejects 17:59.
            if (epgEvent.localStartTime.Ticks >= EPGStartTimeLimit.Ticks)
            {
                return true;
            }

            return false;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool EPGStopTimeEarlierThan(DVBTEvent epgEvent)
        {

            // Also inclusive on local stop time: with a limit of 23:00, an event ending at 23:00
            // passes and one ending at 23:01 fails, so pairing both predicates keeps events that
            // lie wholly inside the window.
            if (epgEvent.localStopTime.Ticks <= EPGStopTimeLimit.Ticks)
            {
                return true;
            }

            return false;
        }

        #endregion

    }
    #endregion
}
