/*
 * Describes three kinds of elementary stream in a DVB service (teletext, bitmap subtitles and
 * video) as plain records whose public properties map onto XML attributes for XmlSerializer;
 * XmlIgnore members stay in memory only. Each type treats a zero PID as "not present" for its
 * validity check, offers a field-by-field Clone, and renders a fixed-width report through
 * ToString. DvbVideo differs in that its encoding is not simply stored: the VideoEncoding getter
 * works it out from the regional settings held by DirectShowUtils and the HD flag, and writes the
 * result back into its field.
 */
using System;
using System.Text;
using System.Xml.Serialization;
using CaptureAndConvert.Utilities;//Log

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// Only PID, magazine number and page number are written to XML, so TeletextType and
    /// SubtitleType fall back to their constructor defaults after deserialization.
    /// </summary>
    [Serializable]
    public class DvbTeletext
    {
        #region "Variables"
        ushort packetID;
        byte teletextType;
        byte magazineNumber;
        byte pageNumber;
        SubtitleEncodingType subtitleType;
        #endregion

        #region "Constructors and Destructors and Overrides"
        /// <summary>
        /// XmlSerializer needs this parameterless constructor; every numeric field starts at zero,
        /// which IsValidSubtitle reads as absent, and the encoding starts as text.
        /// </summary>
        public DvbTeletext()
        {
            packetID = 0;
            teletextType = 0;
            magazineNumber = 0;
            pageNumber = 0;
            subtitleType = SubtitleEncodingType.text;
        }
        #endregion

        #region "Properties"
        [XmlAttribute(AttributeName = "PageNumber")]
        public byte PageNumber
        {
            get { return pageNumber; }
            set { pageNumber = value; }
        }
        [XmlAttribute(AttributeName = "MagazineNumber")]
        public byte MagazineNumber
        {
            get { return magazineNumber; }
            set { magazineNumber = value; }
        }
        [XmlAttribute(AttributeName = "PID")]
        public ushort PID
        {
            get { return packetID; }
            set { packetID = value; }
        }
        [XmlIgnore]
        public byte TeletextType
        {
            get { return teletextType; }
            set { teletextType = value; }
        }
        [XmlIgnore]
        public SubtitleEncodingType SubtitleType
        {
            get { return subtitleType; }
            set { subtitleType = value; }
        }

        #endregion

        public override string ToString()
        {
            // The array is handed to String.Format as its params argument, so each element fills
            // one placeholder; there must be at least as many elements as placeholders or Format
            // throws a FormatException.
            string[] retval = new string[5];

            retval[0] = "DVB Teletext:";
            // The PID is printed in hex and in decimal, so PID 801 shows as 0x321(801).
            retval[1] = "Packet ID:".PadRight(25) + "0x" + packetID.ToString("X") + "(" + packetID.ToString() + ")";
            retval[2] = "Teletext Type:".PadRight(25) + "0x" + teletextType.ToString("X");
            retval[3] = "Teletext Magzine Number:".PadRight(25) + magazineNumber;
            retval[4] = "Teletext Page Number:".PadRight(25) + pageNumber;
            
            return String.Format("{0}\r\n{1}\r\n{2}\r\n{3}\r\n{4}", retval);

        }
        public bool IsValidSubtitle()
        {
            // Only the PID decides validity; a zero PID with a page number set still counts as
            // invalid.
            return packetID != 0 ? true : false;
        }
        /// <summary>
        /// Clone the object
        /// </summary>
        /// <returns></returns>
        public DvbTeletext Clone()
        {
            // Fields are assigned directly rather than through the properties; all are value
            // types, so the copy shares nothing with the source.
            DvbTeletext mySub = new DvbTeletext();

            mySub.packetID = packetID;
            mySub.teletextType = teletextType;
            mySub.magazineNumber = magazineNumber;
            mySub.pageNumber = pageNumber;
            mySub.subtitleType = subtitleType;

            return mySub;
        }

        /// <summary>
        /// Logging failures are swallowed so a logger problem cannot interrupt the caller.
        /// </summary>
        void Log(string msg)
        {
            try
            {
                Logger.Log(msg);
            }
            catch (Exception)
            {
                //ah well
            }
        }
    }
    [Serializable]
    public class DvbSubtitle
    {
        #region "Variables"
        ushort packetID;
        byte subtitlingType;
        ushort compositePageID;
        ushort ancillaryPageID;
        SubtitleEncodingType subtitleType;
        #endregion

        #region "Constructors and Overrides"
        public DvbSubtitle()
        {
            packetID = 0;
            subtitlingType = 0;
            compositePageID = 0;
            ancillaryPageID = 0;
            subtitleType = SubtitleEncodingType.bitmap;
        }
        #endregion

        #region "Properties"
        [XmlAttribute(AttributeName = "AncillaryPageID")]
        public ushort AncillaryPageID
        {
            get { return ancillaryPageID; }
            set { ancillaryPageID = value; }
        }
        [XmlAttribute(AttributeName = "CompositePageID")]
        public ushort CompositePageID
        {
            get { return compositePageID; }
            set { compositePageID = value; }
        }
        [XmlAttribute(AttributeName = "PID")]
        public ushort PID
        {
            get { return packetID; }
            set { packetID = value; }
        }
        [XmlIgnore]
        public byte SubtitlingType
        {
            get { return subtitlingType; }         
            // The write only takes effect while the stored value is zero, so the first non-zero
            // assignment sticks: setting 5 then 7 leaves 5, while setting 0 then 7 leaves 7.
            set 
            {
                //set once only
                if (subtitlingType == 0)
                {
                    subtitlingType = value;
                }
            }
        }
        [XmlIgnore]
        public SubtitleEncodingType SubtitleType
        {
            get { return subtitleType; }
            set { subtitleType = value; }
        }

        #endregion

        public override string ToString()
        {
            string[] retval = new string[5];

            retval[0] = "DVB Subtitle:";
            retval[1] = "Packet ID:".PadRight(25) + "0x" + packetID.ToString("X") + "(" + packetID.ToString() + ")";
            retval[2] = "Subtitling Type:".PadRight(25) + "0x" + subtitlingType.ToString("X");
            retval[3] = "Composite Page ID:".PadRight(25) + compositePageID;
            retval[4] = "Ancillary Page ID:".PadRight(25) + ancillaryPageID;

            return String.Format("{0}\r\n{1}\r\n{2}\r\n{3}\r\n{4}", retval);
            
        }
        public bool IsValidSubtitle()
        {
            return packetID != 0 ? true : false;
        }

        /// <summary>
        /// Clone the object
        /// </summary>
        /// <returns></returns>
        public DvbSubtitle Clone()
        {
            DvbSubtitle mySub = new DvbSubtitle();

            mySub.packetID = packetID;
            // A freshly constructed instance always has subtitlingType zero, so this test always
            // passes; the field is written directly, bypassing the write-once setter.
            if (mySub.subtitlingType == 0)
            {
                mySub.subtitlingType = subtitlingType;
            }
            mySub.compositePageID = compositePageID;
            mySub.ancillaryPageID = ancillaryPageID;
            mySub.subtitleType = subtitleType;

            return mySub;
        }

        void Log(string msg)
        {
            try
            {
                Logger.Log(msg);
            }
            catch (Exception)
            {
                //ah well
            }
        }
    }
    [Serializable]
    public class DvbVideo
    {
        #region "Variables"
        ushort videoPid;
        MPEG2Profile videoProfile;
        MPEG2Level videoLevel;
        bool isHighDefVideo;
        VideoEncodingType videoType;
        #endregion

        #region "Constructors and Destructors and Overrides"
        public DvbVideo()
        {
            videoPid = 0;
            videoProfile = MPEG2Profile.UNDEFINED_PROFILE;
            videoLevel = MPEG2Level.UNDEFINED_PROFILE;
            isHighDefVideo = false;
            videoType = VideoEncodingType.other;
        }
        #endregion

        #region "Properties"
        [XmlAttribute(AttributeName = "Encoding")]
        public VideoEncodingType VideoEncoding
        {
            // Reading this property can change the object, because any stored encoding other than
            // h264 is replaced. When IsCountryCode_NZ() is true it becomes h264; when
            // IsCountryCode_UK() is true it becomes h264 only if IsHighDefVideo is set; otherwise
            // it becomes mpeg2. So a value of other reads back as mpeg2 outside those cases, while
            // h264, once stored, is never changed here.
            get
            {
                //HACK: if 264 is encoded there is now way to tell.
                if (videoType != VideoEncodingType.h264)
                {
                    if (DirectShowUtils.Instance().CVCultureInfo.IsCountryCode_NZ())
                    {
                        //all NZ HD broadcasts are mp4
                        videoType = VideoEncodingType.h264;
                    }
                    else if (DirectShowUtils.Instance().CVCultureInfo.IsCountryCode_UK() && isHighDefVideo)
                    {
                        //all UK HD broadcasts are mp4
                        videoType = VideoEncodingType.h264;
                    }
                    else
                    {
                        videoType = VideoEncodingType.mpeg2;
                    }
                }
                return videoType;
            }
            set { videoType = value; }
        }
        [XmlAttribute(AttributeName = "Level")]
        public MPEG2Level VideoLevel
        {
            get { return videoLevel; }
            set { videoLevel = value; }
        }
        [XmlAttribute(AttributeName = "Profile")]
        public MPEG2Profile VideoProfile
        {
            get { return videoProfile; }
            set { videoProfile = value; }
        }
        [XmlAttribute(AttributeName = "HD")]
        public bool IsHighDefVideo
        {
            get { return isHighDefVideo; }
            set { isHighDefVideo = value; }
        }

        [XmlAttribute(AttributeName = "PID")]
        public ushort PID
        {
            get { return videoPid; }
            set { videoPid = value; }
        }

        #endregion

        /// <summary>
        /// Both sides read VideoEncoding, so the derived encodings are compared and the comparison
        /// can rewrite the stored encoding of either object.
        /// </summary>
        public override bool Equals(object obj)
        {
            DvbVideo dvbvideo = obj as DvbVideo;
            if (dvbvideo == null)
            {
                return false;
            }
            return (dvbvideo.videoPid == videoPid) && (dvbvideo.videoProfile == videoProfile) && (dvbvideo.videoLevel == videoLevel) &&
                (dvbvideo.isHighDefVideo == isHighDefVideo) && (dvbvideo.VideoEncoding == VideoEncoding);

        }
        public override string ToString()
        {
            string[] retval = new string[4];
            retval[0] = "Video PID:".PadRight(25) + "0x" + videoPid.ToString("X") + "(" + videoPid.ToString() + ")";
            // Uses the derived VideoEncoding rather than the raw field, so the printed encoding
            // reflects the region rules.
            retval[1] = "Video Encoding:".PadRight(25) + Enum.GetName(typeof(VideoEncodingType), VideoEncoding);
            retval[2] = "Video Profile:".PadRight(25) + Enum.GetName(typeof(MPEG2Profile), videoProfile);
            retval[3] = "Video Level:".PadRight(25) + Enum.GetName(typeof(MPEG2Level), videoLevel);
            return String.Format("{0}\r\n{1}\r\n{2}\r\n{3}", retval);

        }
        public bool IsAVCEncoded()
        {
            // Goes through VideoEncoding, so the answer depends on the regional settings and the
            // HD flag as well as on any value set.
            return VideoEncoding == VideoEncodingType.h264 ? true : false;
        }
        public bool IsValidVideo()
        {
            return videoPid != 0;
        }

        /// <summary>
        /// Clone the object
        /// </summary>
        /// <returns></returns>
        public DvbVideo Clone()
        {
            DvbVideo mydvbVideo = new DvbVideo();

            mydvbVideo.videoPid = videoPid;
            mydvbVideo.videoProfile = videoProfile;
            mydvbVideo.videoLevel = videoLevel;
            mydvbVideo.isHighDefVideo = isHighDefVideo;
            // The clone receives the derived encoding, and reading it also updates this object's
            // own field.
            mydvbVideo.videoType = VideoEncoding;

            return mydvbVideo;
        }
    }
}
