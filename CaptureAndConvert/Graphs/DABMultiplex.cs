/*
 * Models one DAB multiplex as XML-serializable data: its frequency, ID, name, number and the audio
 * services it carries. The scalar setters are write-once; they accept a value only while the field
 * still holds 0 or null, so the first value set wins, whether it comes from code or from XML
 * deserialization. DetectValidity reads each service's visibility and sets isValid, and both
 * service counters return 0 until isValid is true. Two multiplexes are equal when their frequency
 * and mux ID match.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	[Serializable()]
	public class DABMultiplex
	{
		#region member variables
		private int muxNumber;
		private List<DABService> dabServices;
		
		private uint muxId;
		private string muxName;
		
		private uint frequency;
		/// <summary>
		/// Starts false, so TotalAudioServicesFound and TotalAudioServicesVisible report 0 until
		/// DetectValidity or the IsValid setter makes it true.
		/// </summary>
		private bool isValid;
		#endregion
		
		#region constructor and destructor
		public DABMultiplex() 
		{
			isValid = false;
			
			muxNumber = 0;
			dabServices = new List<DABService>();
			
			muxId = 0;
			muxName = null;

			frequency = 0;
		}
		#endregion
		
		#region Properties
		[XmlAttribute(AttributeName="IsValid")]
		public bool IsValid
		{
			get { return isValid; }
			set { isValid = value; }
		}
		
		[XmlAttribute(AttributeName="MuxID")]
		public uint MuxId
		{
			// Write-once: setting 5 and then 7 leaves 5. Setting 0 leaves the field open for a
			// later value.
			set { if ( muxId == 0 ) muxId = value; }
			get { return muxId; }
		}
		
		[XmlAttribute(AttributeName="Frequency")]
		public uint Frequency
		{
			get { return frequency; }
			set { if ( frequency == 0 ) frequency = value; }
		}

		/// <summary>
		/// Get-only. During deserialization, XmlSerializer adds the services to the list this
		/// getter returns.
		/// </summary>
		[XmlArray("DABServices")]
		[XmlArrayItem(ElementName="DABService", IsNullable=true, Type = typeof(DABService))]
		public List<DABService> DABServices
		{
			get { return dabServices; }
		}

		[XmlAttribute(AttributeName="Name")]
		public string MuxName
		{
			get { return muxName; }
			set { if ( muxName == null ) muxName = value; }
		}
		
		
		[XmlAttribute(AttributeName="Number")]
		public int MuxNumber
		{
			get { return muxNumber; }
			set { if ( muxNumber == 0 ) muxNumber = value; }
		}
		
		/// <summary>
		/// Counts every entry, including null and invisible ones.
		/// </summary>
		[XmlIgnore]
		public int TotalAudioServicesFound
		{
			get
			{
				if ( isValid )
				{
					if ( dabServices != null )
						return dabServices.Count;
				}
				
				return 0;
			}
		}
		
		/// <summary>
		/// Skips null entries and counts only services whose IsVisible is true.
		/// </summary>
		[XmlIgnore]
		public int TotalAudioServicesVisible
		{
			get
			{
				int visibleAudioServices = 0;
				if ( isValid )
				{
					if ( dabServices != null )
					{
						for ( int i = 0; i < dabServices.Count; i++ )
						{
							if ( dabServices[i] != null )
							{
								if ( dabServices[i].IsVisible )
									visibleAudioServices++;
							}
						}
					}
				}
				
				return visibleAudioServices;
			}
		}
		#endregion

		#region Method
		/// <summary>
		/// Each label is longer than three characters, so PadRight(3) leaves it unchanged and the
		/// value follows the colon directly.
		/// </summary>
		public override string ToString()
		{
			string info = string.Format(	"{0}\r\n" +
											"{1}\r\n" +
											"{2}\r\n",
											"Frequency:".PadRight(3) + frequency,
											"Mux ID:".PadRight(3) + muxId,
											"Mux Name:".PadRight(3) + muxName);
			
			// Each non-null service is appended after a blank line.
			if (dabServices != null && dabServices.Count > 0)
			{
				for ( int i = 0; i < dabServices.Count; i++ )
				{
					if ( dabServices[i] != null )
					{
						info +=	"\r\n\r\n" + dabServices[i].ToString();
					}
				}
			}
			
			return info;
		}
		
		/// <summary>
		/// Detect DAB Multiplex information validation.
		/// <para> If DAB Mux name is null or frequency is not greater than 0 the Mux will be <see langword="disabled"/>. </para>
		/// <para> If all DAB service in the multiplex are invisible, the Mux will be <see langword="disabled"/> too. </para>
		/// </summary>
		public void DetectValidity()
		{
			Log("DABMultiplex::DetectValidity...");
			Log(string.Format("Number of DAB services: {0}", dabServices.Count));
			
			// Validity starts true and is then cleared on failure. With 3 services of which 2 are
			// invisible, 2 >= 3 is false, so the mux stays valid. With no services, 0 >= 0 is
			// true, so the mux is invalid. Services should have run DetectDvbServiceVisibility
			// first, or their IsVisible values mean nothing.
			isValid = true;
			if( !string.IsNullOrEmpty(muxName) && frequency > 0 )
			{
				int invisibleDabServiceCount = 0;
				for ( int i = 0; i < dabServices.Count; i++ )
				{
					if ( !dabServices[i].IsVisible )
					{
						invisibleDabServiceCount++;
						Log(string.Format("Found an invisible DAB Service: {0}", dabServices[i].ServiceName));
					}
				}
				
				Log(string.Format("Number of invisible DAB services: {0}", invisibleDabServiceCount));
				
				if ( invisibleDabServiceCount >= dabServices.Count )
				{
					Log("All DAB services are invisible.");
					isValid = false;
				}
			}
			else
			{
				isValid = false;
			}
			
			Log(string.Format("Is current DAB mux valid: {0}", isValid.ToString()));
			Log("DABMultiplex::DetectValidity done.");
		}
		
		/// <summary>
		/// Only frequency and mux ID are compared; name, number and services do not matter.
		/// </summary>
		public override bool Equals(object obj)
		{
			DABMultiplex mux = obj as DABMultiplex;
			if ( mux != null )
			{
				if ( mux.frequency == frequency && mux.muxId == muxId )
				{
					return true;
				}
			}
			return false;
		}
		
		private void Log(string msg)
		{
			Logger.Log(msg);
		}
		#endregion
	}
}
