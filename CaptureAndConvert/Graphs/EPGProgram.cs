/*
 * EPGProgram wraps a private List<EPG> and exposes it as an ICollection<EPG>, passing each
 * operation to that list. XmlEPG is the XML root for one channel's guide data: a Channel holding
 * tuning identifiers and defaults, plus an EPGProgram of entries. Both objects are created in
 * XmlEPG's constructor. GetEPGItem looks entries up by ID through EPGProgram.Find.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;

namespace CaptureAndConvert.Graphs
{
	[Serializable]
	public class EPGProgram : ICollection<EPG>
	{
		/// <summary>
		/// Every member works on this one list; subclasses reach it through EPGListInternal.
		/// </summary>
		private List<EPG> epgListInternal;

		public EPGProgram()
		{
			epgListInternal = new List<EPG>();
		}
		
		public virtual bool IsReadOnly
		{
			get{ return false; }
		}
		
		/// <summary>
		/// Out-of-range indexes throw ArgumentOutOfRangeException from the list.
		/// </summary>
		public virtual EPG this[int index]
		{
			get {return epgListInternal[index];}
			set {epgListInternal[index]=value;}
		}
		
		public virtual int Count
		{
			get{return epgListInternal.Count;}
		}
		
		public void AddRange( IEnumerable<EPG> collection )
		{
			epgListInternal.AddRange(collection);
		}
		
		/// <summary>
		/// Returns a new list, so changing the result does not change this collection, though the
		/// EPG objects are shared.
		/// </summary>
		public List<EPG> FindAll( Predicate<EPG> match )
		{
			return epgListInternal.FindAll(match);
		}
		
		/// <summary>
		/// Linear scan; the first entry whose ID equals epgID is returned, and null is returned
		/// when none matches.
		/// </summary>
		public EPG Find(string epgID)
		{
			for ( int i = 0; i < epgListInternal.Count; i++ )
			{
				if ( epgListInternal[i].ID.Equals(epgID))
				{
					return epgListInternal[i];
				}
			}
			return null;
		}
		public EPG Find( Predicate<EPG> match )
		{
			return epgListInternal.Find(match);
		}
		
		public int RemoveAll( Predicate<EPG> match )
		{
			return epgListInternal.RemoveAll(match);
		}
		
		public void RemoveAt( int index )
		{
			epgListInternal.RemoveAt(index);
		}
		
		public int IndexOf( EPG item )
		{
			return epgListInternal.IndexOf(item);
		}
		
		/// <summary>
		/// Uses EPG's default comparison; List.Sort throws InvalidOperationException if EPG
		/// provides none.
		/// </summary>
		public void Sort()
		{
			epgListInternal.Sort();
		}
		
		public virtual void Add( EPG item )
		{
			epgListInternal.Add(item);
		}
		
		public virtual void CopyTo( EPG[] arr, int arrayIndex )
		{
			epgListInternal.CopyTo(arr, arrayIndex);
		}
		
		public virtual void Clear()
		{
			epgListInternal.Clear();
		}
		
		public virtual bool Contains( EPG item )
		{
			return epgListInternal.Contains(item);
		}
	
		public virtual bool Remove( EPG item )
		{
			return epgListInternal.Remove(item);
		}
		
		/// <summary>
		/// Both enumerators come from the list, so changing the collection while enumerating makes
		/// the enumerator throw.
		/// </summary>
		System.Collections.IEnumerator
		System.Collections.IEnumerable.GetEnumerator()
		{
			return ( epgListInternal as IList<EPG> ).GetEnumerator();
		}
		
		public virtual IEnumerator<EPG> GetEnumerator()
		{
			return ( epgListInternal as IList<EPG> ).GetEnumerator();
		}
		protected List<EPG> EPGListInternal
		{
			get { return epgListInternal; }
		}
	}

	[Serializable]
	[XmlRoot(ElementName="EPG", IsNullable=true)]
	public class XmlEPG
	{
		/// <summary>
		/// Tuning identifiers for the channel the guide data belongs to.
		/// </summary>
		[Serializable]
		public class Channel
		{
			private int bandwidth;
			private int frequency;
			private ushort onid;
			private ushort tsid;
			private ushort sid;
			
			private string subChannel;
			private string defaultAuthority;
			private bool isDefaultAuthorityManual;
			
			public Channel()
			{   
				bandwidth = 0;
				frequency = 0;
				onid = 0;
				tsid = 0;
				sid = 0;
				// String members start empty rather than null.
				subChannel = String.Empty;
				
				defaultAuthority = String.Empty;
				isDefaultAuthorityManual = false;
			}
			
			[XmlElement(ElementName = "DefaultAuthority")]
			public string DefaultAuthority
			{
				get { return defaultAuthority; }
				set { defaultAuthority = value; }
			}
			
			[XmlElement(ElementName = "SubChannel")]
			public string SubChannel
			{
				get { return subChannel; }
				set { subChannel = value; }
			}
			
			[XmlElement(ElementName = "SID")]
			public ushort SID
			{
				get { return sid; }
				set { sid = value; }
			}
			
			[XmlElement(ElementName = "TSID")]
			public ushort TSID
			{
				get { return tsid; }
				set { tsid = value; }
			}
			
			[XmlElement(ElementName = "ONID")]
			public ushort ONID
			{
				get { return onid; }
				set { onid = value; }
			}
			
			[XmlElement(ElementName = "Frequency")]
			public int Frequency
			{
				get { return frequency; }
				set { frequency = value; }
			}
			
			[XmlElement(ElementName = "Bandwidth")]
			public int Bandwidth
			{
				get { return bandwidth; }
				set { bandwidth = value; }
			}
			
			/// <summary>
			/// Not serialized, so after loading from XML it is always false.
			/// </summary>
			[XmlIgnore]
			public bool IsDefaultAuthorityManual
			{
				get { return isDefaultAuthorityManual; }
				set { isDefaultAuthorityManual = value; }
			}
		};
		
		private Channel epgChannel;
		private EPGProgram epgList;

		public XmlEPG ()
		{
			epgChannel = new Channel();
			epgList = new EPGProgram();
		}

		/// <summary>
		/// Get-only. Because EPGProgram is a collection marked with XmlElement, each EPG is written
		/// as its own Program element directly under the root, with no wrapper element.
		/// </summary>
		[XmlElement(ElementName = "Program")]
		public EPGProgram EPGList
		{
			get {return epgList; }
		}

		[XmlElement(ElementName = "Channel", Type = typeof(Channel))]
		public Channel EPGChannel
		{
			get {return epgChannel; }
			set {epgChannel = value; }
		}
		
		/// <summary>
		/// Delegates to EPGProgram.Find(string), so a missing ID gives null.
		/// </summary>
		public EPG GetEPGItem(string epgID)
		{
			return epgList.Find(epgID);
		}
	};
}
