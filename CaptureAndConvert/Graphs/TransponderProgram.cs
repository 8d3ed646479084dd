/*
 * Wraps a private List of Transponder objects as a mutable ICollection, forwarding each member to
 * that list so XmlSerializer can fill it and callers can search it by frequency or predicate.
 * Contains, Remove and IndexOf go through Transponder.Equals, so they match entries by field
 * values rather than by reference. Subclasses reach the same list through the protected
 * TransponderListInternal property, so changes made there show through every public member.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace CaptureAndConvert.Graphs
{
    [Serializable]
    public class TransponderProgram : ICollection<Transponder>
    {
        private List<Transponder> transponderListInternal = new List<Transponder>();

        public virtual bool IsReadOnly
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return false; }
        }

        /// <summary>
        /// Setting an index outside 0 to Count-1 throws from the underlying list; the indexer
        /// replaces an entry and never appends.
        /// </summary>
        public virtual Transponder this[int index]
        {
            get { return transponderListInternal[index]; }
            set { transponderListInternal[index] = value; }
        }

        public virtual int Count
        {
            get { return transponderListInternal.Count; }
        }

        /// <summary>
        /// Items are appended in the given order and duplicates are kept; no frequency uniqueness
        /// is enforced, so Find(int) returns only the first of several matches.
        /// </summary>
        public void AddRange(IEnumerable<Transponder> collection)
        {
            transponderListInternal.AddRange(collection);
        }

        public List<Transponder> FindAll(Predicate<Transponder> match)
        {
            return transponderListInternal.FindAll(match);
        }

        /// <summary>
        /// Scans from the start and returns the first transponder whose Frequency matches, or null
        /// when the list is empty or nothing matches; with entries at 10700 and 11200 and a search
        /// for 11200, index moves from 0 to 1 and the second entry is returned.
        /// </summary>
        public Transponder Find(int frequency)
        {
            var index = 0;
            if (index < transponderListInternal.Count)
            {
                while (transponderListInternal[index].Frequency != frequency)
                {
                    if (++index >= transponderListInternal.Count)
                    {
                        return null;
                    }
                }
                return transponderListInternal[index];
            }
            return null;
        }

        public Transponder Find(Predicate<Transponder> match)
        {
            return transponderListInternal.Find(match);
        }

        public int RemoveAll(Predicate<Transponder> match)
        {
            return transponderListInternal.RemoveAll(match);
        }

        public void RemoveAt(int index)
        {
            transponderListInternal.RemoveAt(index);
        }

        public int IndexOf(Transponder item)
        {
            return transponderListInternal.IndexOf(item);
        }

        /// <summary>
        /// Sorts the transponders by ascending Frequency, since Transponder does not implement
        /// IComparable.
        /// </summary>
        public void Sort()
        {
            // List.Sort is not stable, so transponders that share a frequency may change their
            // relative order.
            transponderListInternal.Sort((a, b) => a.Frequency.CompareTo(b.Frequency));
        }

        public virtual void Add(Transponder item)
        {
            transponderListInternal.Add(item);
        }

        public virtual void CopyTo(Transponder[] arr, int arrayIndex)
        {
            transponderListInternal.CopyTo(arr, arrayIndex);
        }

        public virtual void Clear()
        {
            transponderListInternal.Clear();
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Contains(Transponder item)
        {
            return transponderListInternal.Contains(item);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Remove(Transponder item)
        {
            return transponderListInternal.Remove(item);
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return transponderListInternal.GetEnumerator();
        }

        public virtual IEnumerator<Transponder> GetEnumerator()
        {
            return transponderListInternal.GetEnumerator();
        }

        protected List<Transponder> TransponderListInternal
        {
            get { return transponderListInternal; }
        }

        public void Release()
        {
            GC.SuppressFinalize(this);
        }
    }
}
