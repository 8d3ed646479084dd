/*
 * Holds the networks found by a channel scan and is serialized as the root element of the tuning
 * XML file. Networks are added one at a time, IsValid judges the list as a whole, and an optional
 * trace listener receives its diagnostic lines.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Xml.Serialization;

namespace CaptureAndConvert.Graphs
{
	#region DVBChannel class
	/// <summary>
	/// DVB channel informaion, it consists of a list of DVB Networks
	/// </summary>
	[Serializable()]
	[XmlRootAttribute(ElementName="Channel", Namespace="http://www.dvbcapture.example")]
	public class DvbChannel
	{
		#region member fields
		private int versionNumber;
		/// <summary>
		/// Untyped list; AddADVBNetwork drops nulls, but the DvbNetworks property hands out this
		/// same list, so IsValid also copes with null or foreign entries.
		/// </summary>
		private ArrayList pDvbNetworks;
		private TextWriterTraceListener dvbChannelLog;
		#endregion

		#region constructor/destructor
		public DvbChannel()
		{
			versionNumber = 1;
			pDvbNetworks = new ArrayList();
		}
		#endregion

		#region public methods

		/// <summary>
		/// Add a DVB network
		/// </summary>
		/// <param name="dn"></param>
		public void AddADVBNetwork(DvbNetwork dn)
		{
			if(dn != null)
				pDvbNetworks.Add(dn);
		}

		/// <summary>
		/// Determines if this Dvb at least has a valid transport stream
		/// </summary>
		/// <returns></returns>
		public bool IsValid()
		{
			Log("DvbChannel::IsValid...");

			int invalidNetworks = 0;

			Log(string.Format("Number of DVB networks: {0}", pDvbNetworks.Count));

			// An empty list is invalid before any network is inspected.
			if(pDvbNetworks.Count == 0)
				return false;

			foreach(object item in pDvbNetworks)
			{
				// Null entries and entries of another type fail the cast and count as invalid, as
				// do networks whose IsValid is false.
				DvbNetwork network = item as DvbNetwork;
				if(network != null)
				{
					if(!network.IsValid)
					{
						invalidNetworks++;
						Log(string.Format("Invalid DVB network: {0}", network.NetworkName));
					}
				}
				else
					invalidNetworks++;
			}

			Log(string.Format("Number of invalid DVB networks: {0}", invalidNetworks));

			// One valid entry is enough: with 3 networks and 2 invalid, 2 >= 3 fails and true is
			// returned.
			if(invalidNetworks >= pDvbNetworks.Count)
			{
				Log("All Dvb networks are invalid.");
				return false;
			}

			return true;
		}
		#endregion

		#region properties

		/// <summary>
		/// Gets the internal list of DVB Networks
		/// </summary>
		[XmlArray("DvbNetworks")]
		[XmlArrayItem(ElementName="DVBNetwork", Type=typeof(DvbNetwork), IsNullable=true)]
		public ArrayList DvbNetworks
		{
			get {return pDvbNetworks;}
		}

		[XmlAttributeAttribute(AttributeName="Version")]
		public int VersionNumber
		{
			get { return versionNumber; }
			set { if(value == 0) versionNumber = 0; }
		}

		[XmlIgnore]
		public TextWriterTraceListener DvbChannelLog
		{
			get { return dvbChannelLog; }
			set { dvbChannelLog = value; }
		}
		#endregion

		#region private methods

		/// <summary>
		/// Does nothing without a listener, and write errors are swallowed so logging cannot break
		/// validation.
		/// </summary>
		private void Log(string msg)
		{
			try
			{
				if(dvbChannelLog != null && msg != null)
				{
					dvbChannelLog.WriteLine(msg);
					dvbChannelLog.Flush();
				}
			}
			catch(Exception) {}
		}
		#endregion

	}
	#endregion
}
