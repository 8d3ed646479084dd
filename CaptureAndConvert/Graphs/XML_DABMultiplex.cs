/*
 * Forms the root XML document listing DAB multiplexes, with a version attribute. AddDABMux admits
 * only multiplexes already marked valid. IsValid reports whether at least one stored entry is
 * valid, and TotalAudioServicesVisible sums visible services across all entries. Logging goes to
 * an optional trace listener assigned through DvbChannelLog; with none assigned, nothing is
 * written.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

using CaptureAndConvert;

namespace CaptureAndConvert.Graphs
{
	[Serializable()]
	[XmlRoot(ElementName="DABChannel", Namespace="http://www.tv-vendor.example")]
	public class XML_DABMultiplex
	{   
		private int versionNumber;
		private List<DABMultiplex> pDabMuxList;
		
		private System.Diagnostics.TextWriterTraceListener dabMuxLog;

		public XML_DABMultiplex()
		{
			versionNumber = 1;
			pDabMuxList = new List<DABMultiplex>();
		}

		/// <summary>
		/// Rejects null and any mux whose IsValid is false, so DetectValidity must run first.
		/// Duplicates are not checked.
		/// </summary>
		public bool AddDABMux(DABMultiplex mux)
		{
			if ( mux != null )
			{
				if ( mux.IsValid )
				{
					pDabMuxList.Add(mux);
					return true;
				}
			}
			
			return false;
		}
		
		/// <summary>
		/// Returns false for an empty list, or when every entry is null or invalid. With 3 entries
		/// and 1 invalid, 1 &gt;= 3 is false, so the result is true.
		/// </summary>
		public bool IsValid()
		{
			Log("XML_DABMultiplex::IsValid...");
			Log(string.Format("Number of DAB mux: {0}", pDabMuxList.Count));
			if ( pDabMuxList.Count == 0 )
			{
				return false;
			}
			
			int invalidDabMuxCount = 0;
			for ( int i = 0; i < pDabMuxList.Count; i++ )
			{
				if ( pDabMuxList[i] != null )
				{
					if ( !pDabMuxList[i].IsValid )
					{
						invalidDabMuxCount++;
						Log(string.Format("Invalid DAB mux: {0}", pDabMuxList[i].MuxName));
					}
				}
				else
				{
					invalidDabMuxCount++;
				}
			}
			
			Log(string.Format("Number of invalid DAB mux: {0}", invalidDabMuxCount));
			if ( invalidDabMuxCount >= pDabMuxList.Count )
			{
				Log("All DAB mux are invalid.");
				return false;
			}
			
			return true;
		}

		[XmlArray("DABMultiplexes")]
		[XmlArrayItem(ElementName="DABMultiplex", IsNullable=true, Type = typeof(DABMultiplex))]
		public List<DABMultiplex> DABMuxList
		{
			get { return pDabMuxList; }
		}

		/// <summary>
		/// The setter discards its value, so this reads 1 even after deserializing a different
		/// version.
		/// </summary>
		[XmlAttribute(AttributeName="Version")]
		public int VersionNumber
		{
			get { return versionNumber; }
			set { ; }
		}
		
		[XmlIgnore]
		public System.Diagnostics.TextWriterTraceListener DABMuxLog
		{
			get{ return dabMuxLog; }
		}
		/// <summary>
		/// Write-only counterpart of DABMuxLog; both use the same field.
		/// </summary>
		public System.Diagnostics.TextWriterTraceListener DvbChannelLog
		{
			set { dabMuxLog = value; }
		}
		
		/// <summary>
		/// Each mux adds 0 unless its own IsValid is true.
		/// </summary>
		[XmlIgnore]
		public int TotalAudioServicesVisible
		{
			get
			{
				int visibleAudioServices = 0;
				if ( pDabMuxList != null )
				{
					for ( int i = 0; i < pDabMuxList.Count; i++ )
					{
						if ( pDabMuxList[i] != null )
						{
							visibleAudioServices += pDabMuxList[i].TotalAudioServicesVisible;
						}
					}
				}
				
				return visibleAudioServices;
			}
		}
		
		/// <summary>
		/// Each line is flushed right away, and any exception is swallowed, so a logging failure
		/// cannot interrupt IsValid.
		/// </summary>
		private void Log(string msg)
		{
			try
			{
				if ( dabMuxLog != null )
					if ( msg != null )
					{
						dabMuxLog.WriteLine(msg);
						dabMuxLog.Flush();
					}
			}
			catch ( Exception )
			{}
		}
	}
}
