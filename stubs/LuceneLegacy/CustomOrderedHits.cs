// The product's own addition to its Lucene build (not a Lucene class): the hits of a search in an
// order the caller's comparison gives.
using System.Collections.Generic;

namespace Lucene.Net.Search
{
    public class CustomOrderedHits
    {
        /// <summary>Compares hits x and y (ranks in the search result) like IComparer.Compare.</summary>
        public delegate int CustomSortHandle(Hits hits, int x, int y);

        private readonly Hits hits;
        private readonly int[] order;

        public CustomOrderedHits(Hits hits, CustomSortHandle sortHandle)
        {
            this.hits = hits;
            var list = new List<int>();
            for (int i = 0; i < hits.Length(); i++) list.Add(i);
            if (sortHandle != null)
            {
                // A stable sort: hits the handler calls equal keep their rank order.
                var sorted = new List<int>(list);
                sorted.Sort((x, y) => { int c = sortHandle(hits, x, y); return c != 0 ? c : x.CompareTo(y); });
                list = sorted;
            }
            order = list.ToArray();
        }

        public int Length() { return order.Length; }

        public Lucene.Net.Documents.Document Doc(int n) { return hits.Doc(order[n]); }

        public float Score(int n) { return hits.Score(order[n]); }
    }
}
