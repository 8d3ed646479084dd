/*
 * Holds one EPG event (its ID, texts, categories, ratings, series and item CRIDs and start and
 * stop times) and supplies the checks used to sort events, test them against time windows and
 * match one event against another. Each time is kept in four forms: GPS seconds since 1970, UTC
 * ticks, local ticks and a culture-formatted local string. The stamp setters keep the four forms
 * in step, and GPS seconds are the serialized form. The static limits and recording point are
 * shared by all instances and feed the static predicates, which read an event's local ticks.
 * Equality and hashing go by the ID string alone, ordering goes by GPS start, and looser matches
 * use CRIDs, an ID token, tolerant time checks or adjacency.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;

namespace CaptureAndConvert.Graphs
{
	#region EPGEventStatus
	/// <summary>
	/// Delivery state of one EPG event: whether it was sent and how many tries it took.
	/// </summary>
	public class EPGEventStatus
	{
		public bool Sent;
		public int NumberOfTries;

		public EPGEventStatus()
		{
			this.Sent = false;
			this.NumberOfTries = 0;
		}

		/// <summary>
		/// The output spans two lines, so inside EPG.ToString the status entry adds one line beyond
		/// the twenty labelled entries.
		/// </summary>
		public override String ToString()
		{
			return ("Sent:".PadRight(20) + this.Sent.ToString() +
					"\r\nNumberOfTries:".PadRight(20) + this.NumberOfTries.ToString());
		}
	}
	#endregion
	#region EPG
	[Serializable]
	public partial class EPG : IComparable<EPG>, IEquatable<EPG>, IComparer<EPG>
	{
		/// <summary>
		/// These static limits and the recording point are shared by every EPG instance and
		/// compared against local-time ticks.
		/// </summary>
		public static Int64 EPGStartTimeLimit = 0;
		public static Int64 EPGStopTimeLimit = 0;
		public static Int64 RecordingTimePoint = 0; //Format is the same as DateTime.Ticks (i.e. LOCALETIME) 

		/// <summary>
		/// U1 marshals the bool result as a single byte for native callers; the same attribute
		/// recurs on the other bool members.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool EPGStartTimeLaterThan(EPG epgEvent)
		{
			// Gives true when the start is at or after the limit. With a limit of 1000 ticks, a
			// start of exactly 1000 passes and 999 fails. While the limit is still 0, every
			// non-negative start passes.
			bool laterThan = (epgEvent.startTimeStampLocal < EPGStartTimeLimit) ? false : true;
			return (laterThan);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool EPGStopTimeEarlierThan(EPG epgEvent)
		{
			// Gives true when the stop is at or before the limit, so an equal value passes. A
			// limit left at 0 rejects any event whose stop is above 0.
			bool earlierThan = (epgEvent.stopTimeStampLocal > EPGStopTimeLimit) ? false : true;
			return (earlierThan);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool IsRecordingTimeInTheMiddleOfEPGShow(EPG epgEvent)
		{
			Int64 startTimeStampLocal = epgEvent.startTimeStampLocal;
			Int64 stopTimeStampLocal = epgEvent.stopTimeStampLocal;
			// Both ends are inclusive: a recording point equal to the start tick or the stop tick
			// counts as inside the show.
			bool inTheMiddle = (startTimeStampLocal <= RecordingTimePoint && RecordingTimePoint <= stopTimeStampLocal) ? true : false;
			return (inTheMiddle);
		}

		/// <summary>
		/// Strings start empty, not null, because Equals, GetHashCode and the comparers call
		/// methods on them.
		/// </summary>
		public EPG()
		{
			this.id = String.Empty;
			this.eventId = 0;
			this.title = String.Empty;
			this.description = String.Empty;
			this.extendedDescription = String.Empty;
			// The time fields are zeroed directly and not through the setters. GPS, UTC and local
			// therefore all read 0, although GPS 0 converts to epoch ticks elsewhere, and the time
			// strings stay empty.
			this.startTimeStampGPS = 0;
			this.startTimeStampUTC = 0;
			this.startTimeStampLocal = 0;
			this.startTime = String.Empty;
			this.stopTimeStampGPS = 0;
			this.stopTimeStampUTC = 0;
			this.stopTimeStampLocal = 0;
			this.stopTime = String.Empty;
			this.mainCategory = String.Empty;
			this.subCategory = String.Empty;
			this.parentalRatingCode = String.Empty;
			this.parentalRatingDisplay = String.Empty;
			this.cridItem = String.Empty;
			this.cridSeries = String.Empty;
			// Each new event gets its own status object; Clone is where one gets shared.
			this.status = new EPGEventStatus();
			this.isMerged = false;
			this.isOutdated = false;
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public bool IsEPGWithinCurrentTunerRecordingTimeFrame(DateTime tunerRecordingStartTime, DateTime tunerRecordingStopTime)
		{
			// Only the Ticks of the two arguments are used, so their Kind is ignored and they must
			// already be local times to line up with the local stamps. Both bounds are inclusive,
			// and an event that starts inside but stops past the stop bound is outside.
			bool isEPGWithinCurrentTunerRecordingTimeFrame = ((tunerRecordingStartTime.Ticks <= this.startTimeStampLocal) &&
															  (this.stopTimeStampLocal <= tunerRecordingStopTime.Ticks)) ? true : false;
			return (isEPGWithinCurrentTunerRecordingTimeFrame);
		}

		#region IComparable<EPG> interface
		/// <summary>
		/// Orders by GPS start time only; a null other and any exception both give 0, so they sort
		/// as equal.
		/// </summary>
		virtual public Int32 CompareTo(EPG other)
		{
			try
			{
				if (other != null)
				{
					// Only start seconds are compared, so two different events with the same start
					// compare as 0, and their order relative to each other after a sort is not
					// fixed.
					Int64 thisStartTimeStampGPS = this.startTimeStampGPS;
					Int64 otherStartTimeStampGPS = other.startTimeStampGPS;
					if (thisStartTimeStampGPS < otherStartTimeStampGPS)
					{
						return (-1);
					}
					else if (thisStartTimeStampGPS > otherStartTimeStampGPS)
					{
						return (1);
					}
					else
					{
						return (0);
					}
				}
				else
				{
					return (0);
				}
			}
			catch (Exception)
			{
				return (0);
			}
		}
		#endregion

		#region IComparer<EPG> Members
		/// <summary>
		/// x must not be null, since its CompareTo is called directly.
		/// </summary>
		virtual public Int32 Compare(EPG x, EPG y)
		{
			return (x.CompareTo(y));
		}
		#endregion

		#region Overrides for IEquatable<EPG> Members
		[return: MarshalAs(UnmanagedType.U1)]
		public override bool Equals(Object obj) 
		{
			// The exact-type check means a subclass instance is never equal to an EPG.
			if (obj != null && typeof(EPG) == obj.GetType())
				return Equals(obj as EPG);
			
			return false; 
		}

		[return: MarshalAs(UnmanagedType.U1)]
		virtual public bool Equals(EPG other) 
		{ 
			if (other == null)
			{
				return (false);
			}

			// The comparison is ordinal and case-sensitive and uses no other field, so two events
			// with equal IDs are equal even if their titles or times differ.
			return (this.id.Equals(other.id));
		}

		public override Int32 GetHashCode() 
		{ 
			// The hash agrees with Equals only while the ID stays the same. Changing ID on an
			// event held in a hashed collection strands it, and a null ID makes this throw.
			return (this.id.GetHashCode());
		}

		public override String ToString()
		{
			// A null Status makes building this array throw.
			String[] equalityString = {"\r\n" + "EPG: ID:".PadRight(20) + this.id,
									   "Title:".PadRight(20) + this.title,
									   "Description:".PadRight(20) + this.description,
									   "StartTimeStampGPS:".PadRight(20) + this.startTimeStampGPS.ToString(),
									   "StartTimeStampUTC:".PadRight(20) + this.startTimeStampUTC.ToString(),
									   "StartTimeStampLocal:".PadRight(20) + this.startTimeStampLocal.ToString(),
									   "StartTime:".PadRight(20) + this.startTime,
									   "StopTimeStampGPS:".PadRight(20) + this.stopTimeStampGPS.ToString(),
									   "StopTimeStampUTC:".PadRight(20) + this.stopTimeStampUTC.ToString(),
									   "StopTimeStampLocal:".PadRight(20) + this.stopTimeStampLocal.ToString(),
									   "StopTime:".PadRight(20) + this.stopTime,
									   "MainCategory:".PadRight(20) + this.mainCategory,
									   "SubCategory:".PadRight(20) + this.subCategory,
									   "ParentalRatingCode:".PadRight(20) + this.parentalRatingCode,
									   "ParentalRatingDisplay:".PadRight(20) + this.parentalRatingDisplay,
									   "CRIDItem:".PadRight(20) + this.cridItem,
									   "CRIDSeries:".PadRight(20) + this.cridSeries,
									   "EPGEventStatus:".PadRight(20) + this.status.ToString(),
									   "IsMerged:".PadRight(20) + this.isMerged.ToString(),
									   "IsOutdated:".PadRight(20) + this.isOutdated.ToString() };
			// Each of the twenty entries ends with a line break and the first also begins with
			// one, so the text opens with a blank line.
			return (String.Format("{0}\r\n{1}\r\n{2}\r\n{3}\r\n{4}\r\n{5}\r\n{6}\r\n{7}\r\n{8}\r\n{9}\r\n{10}\r\n{11}\r\n{12}\r\n{13}\r\n{14}\r\n{15}\r\n{16}\r\n{17}\r\n{18}\r\n{19}\r\n",
								   equalityString[0], equalityString[1], equalityString[2], equalityString[3], equalityString[4], equalityString[5], equalityString[6], equalityString[7], equalityString[8], equalityString[9],
								   equalityString[10], equalityString[11], equalityString[12], equalityString[13], equalityString[14], equalityString[15], equalityString[16], equalityString[17], equalityString[18], equalityString[19]));
		}
		#endregion

		[return: MarshalAs(UnmanagedType.U1)]
		public bool IsMetadataChange(EPG other)
		{
			// Gives true when the start string, stop string or title differs. Start and stop are
			// compared as their formatted local text, not as stamps, and other must not be null.
			bool metadataChange = (false == (this.startTime.Equals(other.startTime) && this.stopTime.Equals(other.stopTime) && this.title.Equals(other.title))) ? true : false;
			return (metadataChange);
		}

		/// <summary>
		/// Times are copied through the GPS setters, which rebuild the UTC, local and string forms
		/// from GPS seconds. Status is the same object in both copies, so a change to it shows in
		/// both.
		/// </summary>
		public EPG Clone()
		{
			EPG clonedEPG = new EPG();
			clonedEPG.id = this.id;
			clonedEPG.eventId = this.eventId;
			clonedEPG.title = this.title;
			clonedEPG.description = this.description;
			clonedEPG.extendedDescription = this.extendedDescription;
			// This rewrites the clone's StartTime string from GPS seconds, so StartTime text set
			// by hand on the source is not carried over; StopTimeStampGPS does the same for
			// StopTime.
			clonedEPG.StartTimeStampGPS = this.startTimeStampGPS;
			clonedEPG.StopTimeStampGPS = this.stopTimeStampGPS;
			clonedEPG.mainCategory = this.mainCategory;
			clonedEPG.subCategory = this.subCategory;
			clonedEPG.parentalRatingCode = this.parentalRatingCode;
			clonedEPG.parentalRatingDisplay = this.parentalRatingDisplay;
			clonedEPG.cridItem = this.cridItem;
			clonedEPG.cridSeries = this.cridSeries;
			clonedEPG.status = this.status;
			clonedEPG.isMerged = this.isMerged;
			clonedEPG.isOutdated = this.isOutdated;
			return (clonedEPG);
		}

		public String ToStringShort()
		{
			String[] equalityString = {"Event ID:".PadRight(25) + this.eventId.ToString(),
									   "Title:".PadRight(25) + this.title,
									   "Local Start Time:".PadRight(25) + this.startTime,
									   "Local Stop Time:".PadRight(25) + this.stopTime};
			// The text starts with a line break and, unlike ToString, has none at the end.
			return (String.Format("\r\n{0}\r\n{1}\r\n{2}\r\n{3}", equalityString[0], equalityString[1], equalityString[2], equalityString[3]));
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public bool IsConsecutive(EPG other)
		{
			Int64 thisStartTimeStampGPS = this.startTimeStampGPS;
			Int64 otherStartTimeStampGPS = other.startTimeStampGPS;
			// When this event starts first, the gap runs from this stop to the other start;
			// otherwise, including equal starts, it runs from the other stop to this start.
			// Example: this runs 1000 to 2000 and the other starts at 2030, giving |2030 - 2000| =
			// 30, within the 60-second tolerance.
			if (thisStartTimeStampGPS < otherStartTimeStampGPS)
			{
				bool consecutive = (Math.Abs(otherStartTimeStampGPS - this.stopTimeStampGPS) <= 60) ? true : false;
				return (consecutive);
			}
			else
			{
				Int64 otherStopTimeStampGPS = other.stopTimeStampGPS;
				bool consecutive = (Math.Abs(thisStartTimeStampGPS - otherStopTimeStampGPS) <= 60) ? true : false;
				return (consecutive);
			}
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public bool EqualsLength(EPG other)
		{
			// Lengths are in GPS seconds. With the 300-second tolerance, lengths of 3600 and 3840
			// count as equal (difference 240), while 3600 and 3960 do not.
			Int64 thisLength = this.stopTimeStampGPS - this.startTimeStampGPS;
			Int64 otherLength = other.stopTimeStampGPS - other.startTimeStampGPS;
			bool equalLength = (Math.Abs(otherLength - thisLength) <= 300) ? true : false;
			return (equalLength);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public bool EqualsCRID(EPG other)
		{
			if (other == null)
			{
				return (false);
			}

			try
			{
				Boolean equalsCRID;
				// The most specific match comes first. When both events carry both CRIDs, both
				// must agree, so an equal series with different items gives false.
				if (!String.IsNullOrEmpty(this.cridSeries) && !String.IsNullOrEmpty(this.cridItem) && !String.IsNullOrEmpty(other.cridSeries) && !String.IsNullOrEmpty(other.cridItem))
				{
					equalsCRID = ((this.cridSeries.Equals(other.cridSeries) && this.cridItem.Equals(other.cridItem)) ? true : false);
				}
				else if (!String.IsNullOrEmpty(this.cridItem) && !String.IsNullOrEmpty(other.cridItem))
				{
					// Reached when either side lacks a series CRID but both have an item CRID; the
					// item then decides alone.
					equalsCRID = (this.cridItem.Equals(other.cridItem));
				}
				else if (!String.IsNullOrEmpty(this.cridSeries) && !String.IsNullOrEmpty(other.cridSeries))
				{
					equalsCRID = (this.cridSeries.Equals(other.cridSeries));
				}
				else
				{
					// When the two events share no CRID kind, matching falls back to ID equality.
					equalsCRID = this.Equals(other);
				}
				return (equalsCRID);
			}
			catch (Exception)
			{
				// Any exception in the comparisons gives false instead of propagating.
				return (false);
			}
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public bool EqualsEventID(EPG other)
		{
			if (other == null)
			{
				return (false);
			}

			try
			{
				// Splitting on ':' chars, not on "::", leaves empty tokens between the colons.
				// Example: "a::b::c" gives a, "", b, "", c, so index 4 is c, the third segment.
				// IDs with fewer segments throw and give false.
				String[] idTokens = this.id.Split("::".ToCharArray());
				String eventID = idTokens[4];

				String[] otherTokens = other.id.Split("::".ToCharArray());
				String otherEventID = otherTokens[4];
				// An ordinal, case-sensitive comparison of the two extracted tokens.
				Boolean equalsEventID = eventID.Equals(otherEventID);
				return (equalsEventID);
			}
			catch (Exception)
			{
				return (false);
			}
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public bool IsEPGTimeChanged(EPG other)
		{
			if (other == null)
			{
				return (false);
			}

			// Any change to either GPS boundary, even one second, counts as a time change.
			bool epgTimeChanged = (this.startTimeStampGPS != other.startTimeStampGPS || this.stopTimeStampGPS != other.stopTimeStampGPS) ? true : false;
			return (epgTimeChanged);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public bool IsEPGTimeOverlapped(EPG other)
		{
			if (other == null)
			{
				return (false);
			}

			//Event titles match and events start and stop within 5 minutes of each other.
			bool epgTimeOverlapped;
			// Local values are ticks, so TimeSpan turns their difference straight into minutes.
			if (this.title.Equals(other.title, StringComparison.OrdinalIgnoreCase) &&
				new TimeSpan(Math.Abs(this.startTimeStampLocal - other.startTimeStampLocal)).TotalMinutes <= 5.0 &&
				new TimeSpan(Math.Abs(this.stopTimeStampLocal - other.stopTimeStampLocal)).TotalMinutes <= 5.0)
			{
				epgTimeOverlapped = true;
			}
			else
			{
				epgTimeOverlapped = false;
			}
			return (epgTimeOverlapped);
		}

		#region Properties
		/// <summary>
		/// These XML element names fix the serialized shape, so renaming a property leaves its
		/// element name unchanged.
		/// </summary>
		[System.Xml.Serialization.XmlElement(ElementName="CRIDSeries")]
		public String CRIDSeries 
		{ 
			get { return (this.cridSeries); } 
			set { this.cridSeries = value; }
		}
		[System.Xml.Serialization.XmlElement(ElementName="CRIDItem")]
		public String CRIDItem 
		{ 
			get { return (this.cridItem); } 
			set { this.cridItem = value; }
		}
		[System.Xml.Serialization.XmlElement(ElementName="ParentalRatingDisplay")]
		public String ParentalRatingDisplay 
		{ 
			get { return (this.parentalRatingDisplay); } 
			set { this.parentalRatingDisplay = value; }
		}
		[System.Xml.Serialization.XmlElement(ElementName="ParentalRatingCode")]
		public String ParentalRatingCode 
		{ 
			get { return (this.parentalRatingCode); } 
			set { this.parentalRatingCode = value; }
		}
		[System.Xml.Serialization.XmlElement(ElementName="SubCategory")]
		public String SubCategory 
		{ 
			get { return (this.subCategory); } 
			set { this.subCategory = value; }
		}
		[System.Xml.Serialization.XmlElement(ElementName="MainCategory")]
		public String MainCategory 
		{ 
			get { return (this.mainCategory); } 
			set { this.mainCategory = value; }
		}
		[System.Xml.Serialization.XmlElement(ElementName="StopTime")]
		public String StopTime 
		{ 
			get { return (this.stopTime); } 
			// Setting this text touches no stamp, so it can disagree with the stop stamps until a
			// stamp setter runs.
			set { this.stopTime = value; }
		}
		/// <summary>
		/// Only the GPS stamps are serialized; the UTC, local and string forms are rebuilt from
		/// them when this setter runs.
		/// </summary>
		[System.Xml.Serialization.XmlElement(ElementName="StopTimeStamp")]
		public Int64 StopTimeStampGPS 
		{ 
			get { return (this.stopTimeStampGPS); }
			set 
			{ 
				this.stopTimeStampGPS = value;
				// GPS here means whole seconds after 1970-01-01. Example: a value of 60 gives the
				// epoch plus 600000000 ticks.
				DateTime gpsEpoch = new DateTime(1970, 1, 1, 0, 0, 0);
				// Negative values give times before the epoch. A result outside DateTime's tick
				// range makes the constructor throw after stopTimeStampGPS is already written,
				// while the other forms keep their old values.
				DateTime stopTimeAsUTC = new DateTime(gpsEpoch.Ticks + value * 10000000L);
				this.stopTimeStampUTC = stopTimeAsUTC.Ticks;
				// The epoch and the built value have Kind Unspecified, which ToLocalTime treats as
				// UTC, so the shift to local time happens here.
				DateTime stopTimeAsLocal = stopTimeAsUTC.ToLocalTime();
				this.stopTimeStampLocal = stopTimeAsLocal.Ticks;
				// Overwrites StopTime, so a StopTime value set earlier does not survive a later
				// GPS assignment.
				this.stopTime = stopTimeAsUTC.ToLocalTime().ToString();
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public Int64 StopTimeStampUTC
		{
			get { return (this.stopTimeStampUTC); }
			set
			{
				this.stopTimeStampUTC = value;
				// Ticks given here are taken as UTC, because their Kind is Unspecified and
				// ToLocalTime treats that as UTC.
				DateTime stopTimeAsUTC = new DateTime(value);
				DateTime stopTimeAsLocal = stopTimeAsUTC.ToLocalTime();
				this.stopTimeStampLocal = stopTimeAsLocal.Ticks;
				this.stopTime = stopTimeAsUTC.ToLocalTime().ToString();
				DateTime gpsEpoch = new DateTime(1970, 1, 1, 0, 0, 0);
				// Integer division drops sub-second ticks, so the GPS value rounds toward the
				// epoch.
				this.stopTimeStampGPS = (value - gpsEpoch.Ticks) / 10000000L;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public Int64 StopTimeStampLocal
		{
			get { return (this.stopTimeStampLocal); }
			set
			{
				this.stopTimeStampLocal = value;
				DateTime stopTimeAsLocal = new DateTime(value);
				// The ticks have Kind Unspecified, which ToUniversalTime treats as local time.
				DateTime stopTimeAsUTC = stopTimeAsLocal.ToUniversalTime();
				this.stopTimeStampUTC = stopTimeAsUTC.Ticks;
				// The text comes from the current culture, so its format varies between machines
				// and IsMetadataChange compares it as text.
				this.stopTime = stopTimeAsLocal.ToString();
				DateTime gpsEpoch = new DateTime(1970, 1, 1, 0, 0, 0);
				// Round-trip example: in a zone one hour ahead of UTC, local ticks one hour past
				// the epoch convert to the epoch itself and so to GPS 0.
				this.stopTimeStampGPS = (this.stopTimeStampUTC - gpsEpoch.Ticks) / 10000000L;
			}
		}
		[System.Xml.Serialization.XmlElement(ElementName="StartTime")]
		public String StartTime 
		{ 
			get { return (this.startTime); } 
			// As with StopTime, setting only this text leaves the start stamps unchanged.
			set { this.startTime = value; }
		}
		[System.Xml.Serialization.XmlElement(ElementName="StartTimeStamp")]
		public Int64 StartTimeStampGPS 
		{ 
			get { return (this.startTimeStampGPS); } 
			set 
			{ 
				this.startTimeStampGPS = value;
				DateTime gpsEpoch = new DateTime(1970, 1, 1, 0, 0, 0);
				// As in StopTimeStampGPS, an out-of-range result throws after startTimeStampGPS
				// has already been written.
				DateTime startTimeAsUTC = new DateTime(gpsEpoch.Ticks + value * 10000000L);
				this.startTimeStampUTC = startTimeAsUTC.Ticks;
				// Same conversion as StopTimeStampGPS. The start string and local ticks are
				// derived from the same UTC instant.
				this.startTime = startTimeAsUTC.ToLocalTime().ToString();
				DateTime startTimeAsLocal = startTimeAsUTC.ToLocalTime();
				this.startTimeStampLocal = startTimeAsLocal.Ticks;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public Int64 StartTimeStampUTC
		{
			get { return (this.startTimeStampUTC); }
			set
			{
				this.startTimeStampUTC = value;
				DateTime startTimeAsUTC = new DateTime(value);
				DateTime startTimeAsLocal = startTimeAsUTC.ToLocalTime();
				this.startTimeStampLocal = startTimeAsLocal.Ticks;
				this.startTime = startTimeAsUTC.ToLocalTime().ToString();
				DateTime gpsEpoch = new DateTime(1970, 1, 1, 0, 0, 0);
				// Ticks before the epoch give negative GPS seconds, and the division truncates
				// toward zero, so -1.5 seconds becomes -1.
				this.startTimeStampGPS = (value - gpsEpoch.Ticks) / 10000000L;
			}
		}
		[System.Xml.Serialization.XmlIgnore]
		public Int64 StartTimeStampLocal
		{
			get { return (this.startTimeStampLocal); }
			set
			{
				this.startTimeStampLocal = value;
				DateTime startTimeAsLocal = new DateTime(value);
				// The ticks are taken as machine-local time, and GPS seconds are derived from the
				// resulting UTC.
				DateTime startTimeAsUTC = startTimeAsLocal.ToUniversalTime();
				this.startTimeStampUTC = startTimeAsUTC.Ticks;
				this.startTime = startTimeAsLocal.ToString();
				DateTime gpsEpoch = new DateTime(1970, 1, 1, 0, 0, 0);
				this.startTimeStampGPS = (this.startTimeStampUTC - gpsEpoch.Ticks) / 10000000L;
			}
		}
		[System.Xml.Serialization.XmlElement(ElementName="ExtendedDescription")]
		public String ExtendedDescription 
		{ 
			get { return (this.extendedDescription); } 
			set { this.extendedDescription = value; }
		}
		[System.Xml.Serialization.XmlElement(ElementName="Description")]
		public String Description 
		{ 
			get { return (this.description); } 
			set { this.description = value; }
		}
		[System.Xml.Serialization.XmlElement(ElementName="Title")]
		public String Title 
		{ 
			get { return (this.title); } 
			set { this.title = value; }
		}
		[System.Xml.Serialization.XmlElement(ElementName="ID")]
		public String ID 
		{ 
			get { return (this.id); } 
			// Null is accepted here, but then Equals and GetHashCode throw and EqualsEventID
			// returns false.
			set { this.id = value; }
		}
		/// <summary>
		/// Status is not serialized, so an event read back by XmlSerializer gets the fresh status
		/// made by the constructor.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public EPGEventStatus Status
		{
			get { return (this.status); }
			set { this.status = value; }
		}
		/// <summary>
		/// The event number is also left out of XML, so a deserialized event has eventId 0 and only
		/// ID identifies it.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public UInt16 EventId
		{
			get { return (this.eventId); }
			set { this.eventId = value; }
		}
		/// <summary>
		/// IsMerged and IsOutdated are likewise left out of XML, so they come back false.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public bool IsMerged
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get { return (this.isMerged); }
			[param: MarshalAs(UnmanagedType.U1)]
			set { this.isMerged = value; }
		}
		[System.Xml.Serialization.XmlIgnore]
		public bool IsOutdated
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get { return (this.isOutdated); }
			[param: MarshalAs(UnmanagedType.U1)]
			set { this.isOutdated = value; }
		}
		#endregion

		#region Member Variables
		/// <summary>
		/// The identity key for Equals, GetHashCode and EqualsEventID.
		/// </summary>
		private String id;
		private UInt16 eventId;
		private String title;
		private String description;
		private String extendedDescription;
		/// <summary>
		/// The start forms and the stop forms stay in step only through the property setters;
		/// direct field writes, as in the constructor, bypass that.
		/// </summary>
		private Int64 startTimeStampGPS;
		private Int64 startTimeStampUTC;
		private Int64 startTimeStampLocal;
		private String startTime;
		private Int64 stopTimeStampGPS;
		private Int64 stopTimeStampUTC;
		private Int64 stopTimeStampLocal;
		private String stopTime;
		private String mainCategory;
		private String subCategory;
		private String parentalRatingCode;
		private String parentalRatingDisplay;
		private String cridItem;
		private String cridSeries;
		/// <summary>
		/// Held by reference, so clones share it.
		/// </summary>
		private EPGEventStatus status;
		private bool isMerged;
		private bool isOutdated;
		#endregion

		#region Mojo
		/// <summary>
		/// Its only effect is to stop the finalizer from running for this object; no fields are
		/// cleared.
		/// </summary>
		public void Release() {
			GC.SuppressFinalize(this);
			return;
		}
		#endregion
	}
	#endregion
}
