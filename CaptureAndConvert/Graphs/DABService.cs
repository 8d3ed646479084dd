/*
 * Describes one audio service inside a DAB multiplex, stored as a tuner input that can be
 * XML-serialized. Its name is kept in step with the inherited channel name: ServiceName fills both
 * only once, while the ChannelName setter always overwrites both. The back reference to the owning
 * multiplex is set once and copies that multiplex's frequency at that moment.
 * DetectDvbServiceVisibility makes a service visible only when it has a name, and
 * DABMultiplex.DetectValidity relies on that result.
 */
using System;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

using CaptureAndConvert;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	[Serializable()]
	public class DABService : ICVTunerInput
	{
		/// <summary>
		/// Not serialized, so it is null after deserialization until the DABMultiplex setter
		/// assigns it.
		/// </summary>
		private DABMultiplex pDABMux;
		
		private int serviceNumber;
		private ushort serviceId;
		private string serviceName;
		private bool isVisible;
		
		[XmlIgnore]
		public DABMultiplex DABMultiplex
		{
			get { return pDABMux; }
			// Only the first assignment counts. The value must be non-null, because its Frequency
			// is read here. If the mux frequency is still 0 when attached, this service keeps 0
			// even after the mux frequency is set.
			set
			{
			    if (pDABMux == null)
			    {
			        pDABMux = value;
			        frequency = value.Frequency;
			    }
			}
		}
		
		[XmlAttribute(AttributeName="Visible")]
		public bool IsVisible
		{
			get { return isVisible; }
			set { isVisible = value; }
		}
		
		[XmlAttribute(AttributeName="SID")]
		public ushort ServiceId
		{
			// Write-once, like the multiplex's own IDs: a nonzero ID ignores later sets.
			set { if ( serviceId == 0 ) serviceId = value; }
			get { return serviceId; }
		}
		
		[XmlAttribute(AttributeName="Name")]
		public string ServiceName
		{
			get { return serviceName; }
			set 
			{ 
				if ( serviceName == null)
				{
					serviceName = value;
					channelName = value;
				}
			}
		}
		
		/// <summary>
		/// Unlike ServiceName, this always overwrites, so it can rename a service whose name is
		/// already set.
		/// </summary>
		[XmlIgnore]
		public override string ChannelName
		{
			set
			{
				channelName = value;
				serviceName = value;
			}
		}
		
		[XmlAttribute(AttributeName="Number")]
		public int ServiceNumber
		{
			get { return serviceNumber; }
			set { serviceNumber = value; }
		}
		
		/// <summary>
		/// Visible exactly when the name is non-null and non-empty; the earlier visibility value is
		/// discarded.
		/// </summary>
		public void DetectDvbServiceVisibility()
		{
			LnLog("DetectDvbServiceVisibility...");
			isVisible = false;
			if ( !string.IsNullOrEmpty(serviceName) )
			{
				isVisible = true;
			}
			Log(string.Format("isVisible: {0}", isVisible.ToString()));
			LogLn("DetectDvbServiceVisibility done.");
		}
		
		public override bool Equals(object obj)
		{
			DABService service = obj as DABService;
			// A mux that is not set only matches another mux that is not set. Names are compared
			// without regard to case.
			if ( service != null && object.Equals(service.pDABMux, pDABMux) && service.serviceId == serviceId 
				&& string.Compare(service.serviceName, serviceName, true) == 0)
			{
				return true;
			}
			
			return false;
		}
		
		/// <summary>
		/// The ID appears in hex and in decimal, for example 26 prints as "0x1A(26)".
		/// </summary>
		public override string ToString()
		{
			return string.Format(	"{0}\r\n" +
									"{1}\r\n" +
									"{2}",
									
									"Service ID:".PadRight(25) + 
											"0x" + serviceId.ToString("X") + "(" + serviceId + ")",
									"Service Name:".PadRight(25) + serviceName,
									"IsVisible:".PadRight(25) + isVisible);
		}
		
		void LnLog(string msg)
		{
			Logger.LnLog(msg);
		}
		
		void Log(string msg)
		{
			Logger.Log(msg);
		}

		void LogLn(string msg)
		{
			Logger.LogLn(msg);
		}
	}
}
