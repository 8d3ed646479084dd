// Stand-in for the old Lucene.Net 1.x/2.x API the 24-7 Manager's subtitle search calls
// (IndexSearcher(path), StandardAnalyzer(), QueryParser, Query, Hits, Document, IndexWriter, Field):
// each hands on to the served Lucene.Net 4.8. Only the members the callers use.
extern alias L48;
using System;
using System.Collections.Generic;
using L48Search = L48::Lucene.Net.Search;
using L48Docs = L48::Lucene.Net.Documents;
using L48Index = L48::Lucene.Net.Index;
using L48Store = L48::Lucene.Net.Store;
using L48Util = L48::Lucene.Net.Util;

namespace Lucene.Net.Documents
{
    /// <summary>A stored document: its fields by name.</summary>
    public class Document
    {
        internal readonly L48Docs.Document Inner;

        public Document() { Inner = new L48Docs.Document(); }
        internal Document(L48Docs.Document inner) { Inner = inner; }

        public string Get(string name) { return Inner.Get(name); }

        public void Add(Field field) { Inner.Add(field.Inner); }
    }

    /// <summary>A field: stored and/or indexed (tokenized or as one term).</summary>
    public class Field
    {
        public sealed class Store { public static readonly Store YES = new Store(true), NO = new Store(false); internal readonly bool Value; private Store(bool v) { Value = v; } }
        public sealed class Index { public static readonly Index TOKENIZED = new Index(1), UN_TOKENIZED = new Index(2), NO = new Index(0); internal readonly int Value; private Index(int v) { Value = v; } }

        internal readonly L48Docs.Field Inner;

        public Field(string name, string value, Store store, Index index)
        {
            var type = new L48Docs.FieldType { IsStored = store.Value, IsIndexed = index.Value != 0, IsTokenized = index.Value == 1 };
            Inner = new L48Docs.Field(name, value ?? string.Empty, type);
        }
    }
}

namespace Lucene.Net.Analysis.Standard
{
    public class StandardAnalyzer
    {
        internal readonly L48::Lucene.Net.Analysis.Analyzer Inner = new L48::Lucene.Net.Analysis.Standard.StandardAnalyzer(L48Util.LuceneVersion.LUCENE_48);
    }
}

namespace Lucene.Net.QueryParsers
{
    public class QueryParser
    {
        private readonly L48::Lucene.Net.QueryParsers.Classic.QueryParser inner;

        public QueryParser(string field, Lucene.Net.Analysis.Standard.StandardAnalyzer analyzer)
        {
            inner = new L48::Lucene.Net.QueryParsers.Classic.QueryParser(L48Util.LuceneVersion.LUCENE_48, field, analyzer.Inner);
        }

        public Lucene.Net.Search.Query Parse(string query)
        {
            return new Lucene.Net.Search.Query(inner.Parse(query));
        }
    }
}

namespace Lucene.Net.Index
{
    /// <summary>Writes documents into the index folder at path (create = start a new index).</summary>
    public class IndexWriter
    {
        private readonly L48Index.IndexWriter inner;
        private readonly string path;

        public IndexWriter(string path, Lucene.Net.Analysis.Standard.StandardAnalyzer analyzer, bool create)
        {
            this.path = path;
            var config = new L48Index.IndexWriterConfig(L48Util.LuceneVersion.LUCENE_48, analyzer.Inner)
            {
                OpenMode = create ? L48Index.OpenMode.CREATE : L48Index.OpenMode.CREATE_OR_APPEND
            };
            inner = new L48Index.IndexWriter(L48Store.FSDirectory.Open(path), config);
        }

        public void AddDocument(Lucene.Net.Documents.Document doc) { inner.AddDocument(doc.Inner); }

        /// <summary>
        /// Commits and closes. The old index format kept its segment list in a file named
        /// "segments", which readers look for; it is written naming the 4.8 commit.
        /// </summary>
        public void Close()
        {
            inner.Dispose();
            var directory = new System.IO.DirectoryInfo(path);
            System.IO.File.WriteAllText(System.IO.Path.Combine(path, "segments"), L48Index.SegmentInfos.GetLastCommitSegmentsFileName(L48Store.FSDirectory.Open(directory)));
        }
    }
}

namespace Lucene.Net.Search
{
    public class Query
    {
        internal readonly L48Search.Query Inner;
        internal Query(L48Search.Query inner) { Inner = inner; }
        public override string ToString() { return Inner.ToString(); }
    }

    /// <summary>Searches the index folder at path.</summary>
    public class IndexSearcher
    {
        private readonly L48Index.DirectoryReader reader;
        private readonly L48Search.IndexSearcher inner;

        public IndexSearcher(string path)
        {
            reader = L48Index.DirectoryReader.Open(L48Store.FSDirectory.Open(path));
            inner = new L48Search.IndexSearcher(reader);
        }

        /// <summary>All matching documents, best score first.</summary>
        public Hits Search(Query query)
        {
            var top = inner.Search(query.Inner, Math.Max(1, reader.MaxDoc));
            return new Hits(inner, top);
        }

        public void Close() { reader.Dispose(); }
    }

    /// <summary>The result of a search: documents by rank with their scores.</summary>
    public class Hits
    {
        private readonly L48Search.IndexSearcher searcher;
        private readonly L48Search.ScoreDoc[] scoreDocs;
        private readonly Dictionary<int, Lucene.Net.Documents.Document> docs = new Dictionary<int, Lucene.Net.Documents.Document>();

        internal Hits(L48Search.IndexSearcher searcher, L48Search.TopDocs top)
        {
            this.searcher = searcher;
            scoreDocs = top.ScoreDocs;
        }

        public int Length() { return scoreDocs.Length; }

        public Lucene.Net.Documents.Document Doc(int n)
        {
            Lucene.Net.Documents.Document doc;
            if (!docs.TryGetValue(n, out doc))
            {
                doc = new Lucene.Net.Documents.Document(searcher.Doc(scoreDocs[n].Doc));
                docs[n] = doc;
            }
            return doc;
        }

        public float Score(int n) { return scoreDocs[n].Score; }

        public int Id(int n) { return scoreDocs[n].Doc; }
    }
}
