// Stands in for Lucene.Net 2.x, which no registry serves: the members the code calls, handed on to Lucene.Net 4.8.
extern alias L48;
using System.IO;
using LA = L48::Lucene.Net.Analysis;
using LD = L48::Lucene.Net.Documents;
using LI = L48::Lucene.Net.Index;
using LS = L48::Lucene.Net.Search;
using LH = L48::Lucene.Net.Search.Highlight;
using LQ = L48::Lucene.Net.QueryParsers.Classic;
using LStore = L48::Lucene.Net.Store;
using LuceneVersion = L48::Lucene.Net.Util.LuceneVersion;

namespace Lucene.Net.Analysis
{
    /// <summary>An analyzer; Inner is the 4.8 analyzer that does the work.</summary>
    public abstract class Analyzer
    {
        internal LA.Analyzer Inner;
        /// <summary>
        /// Lucene.Net 2.x leaves TokenStream(fieldName, reader) to each analyzer subclass. Here
        /// every analyzer uses a character tokenizer, and the field name f is ignored.
        /// </summary>
        protected Analyzer() { Inner = LA.Analyzer.NewAnonymous((f, r) => { LA.Tokenizer t = CreateTokenizer(r); return new LA.TokenStreamComponents(t); }); }
        /// <summary>Subclasses split the text into words by the character test IsTokenChar.</summary>
        protected virtual bool IsTokenChar(int c) { return !char.IsWhiteSpace((char)c); }
        private LA.Tokenizer CreateTokenizer(TextReader r) { return new CharTokenizer(this, r); }
        private sealed class CharTokenizer : LA.Util.CharTokenizer
        {
            private readonly Analyzer owner;
            public CharTokenizer(Analyzer owner, TextReader r) : base(LuceneVersion.LUCENE_48, r) { this.owner = owner; }
            protected override bool IsTokenChar(int c) { return owner.IsTokenChar(c); }
        }
    }
    /// <summary>Splits text on white space, keeping case.</summary>
    public class WhitespaceAnalyzer : Analyzer
    {
    }
    public sealed class TokenStream
    {
        internal LA.TokenStream Inner;
        internal TokenStream(LA.TokenStream inner) { Inner = inner; }
    }
}

namespace Lucene.Net.Analysis.Standard
{
    /// <summary>DataSearch.cs imports this namespace and uses none of its types; a C# using needs one type in it.</summary>
    internal static class NamespaceImported { }
}

namespace Lucene.Net.Documents
{
    public class Document
    {
        internal LD.Document Inner;
        public Document() { Inner = new LD.Document(); }
        internal Document(LD.Document inner) { Inner = inner; }
        public void Add(Field field) { Inner.Add(field.Inner); }
        public string Get(string name) { return Inner.Get(name); }
    }
    public class Field
    {
        /// <summary>
        /// Lucene.Net 2.x's Field.Store, Field.Index and Field.TermVector have more values than
        /// these three enums.
        /// </summary>
        public enum Store { YES, NO }
        public enum Index { NO, TOKENIZED, UN_TOKENIZED }
        public enum TermVector { NO, WITH_POSITIONS_OFFSETS }
        internal LD.Field Inner;
        public Field(string name, string value, Store store, Index index) : this(name, value, store, index, TermVector.NO) { }
        public Field(string name, string value, Store store, Index index, TermVector termVector)
        {
            LD.FieldType type = new LD.FieldType();
            type.IsStored = store == Store.YES;
            type.IsIndexed = index != Index.NO;
            type.IsTokenized = index == Index.TOKENIZED;
            type.StoreTermVectors = type.StoreTermVectorPositions = type.StoreTermVectorOffsets
                = termVector == TermVector.WITH_POSITIONS_OFFSETS;
            Inner = new LD.Field(name, value, type);
        }
    }
}

namespace Lucene.Net.Store
{
    public abstract class Directory
    {
        internal LStore.Directory Inner;
        public void Close() { Inner.Dispose(); }
    }
    public class FSDirectory : Directory
    {
        /// <summary>2.x wrote a commit file named "segments"; the callers test for it, so it is kept beside 4.8's segments_N.</summary>
        internal const string Marker = "segments";
        internal string Path;
        private FSDirectory(string path) { Path = path; Inner = LStore.FSDirectory.Open(path); }
        /// <summary>The callers only open (create is false); IndexWriter's create flag makes a new index.</summary>
        public static FSDirectory GetDirectory(string path, bool create) { return new FSDirectory(path); }
    }
    public class RAMDirectory : Directory
    {
        public RAMDirectory() { Inner = new LStore.RAMDirectory(); }
    }
}

namespace Lucene.Net.Index
{
    using Lucene.Net.Analysis;
    using Lucene.Net.Documents;
    using Lucene.Net.Store;

    public class IndexWriter
    {
        private LI.IndexWriter inner;
        private string path;
        public IndexWriter(string path, Analyzer a, bool create) : this(FSDirectory.GetDirectory(path, false), a, create) { }
        public IndexWriter(Directory d, Analyzer a, bool create)
        {
            LI.IndexWriterConfig config = new LI.IndexWriterConfig(LuceneVersion.LUCENE_48, a.Inner);
            config.OpenMode = create ? LI.OpenMode.CREATE : LI.OpenMode.APPEND;
            inner = new LI.IndexWriter(d.Inner, config);
            FSDirectory fs = d as FSDirectory;
            if (fs != null) { path = fs.Path; }
        }
        public void AddDocument(Document doc) { inner.AddDocument(doc.Inner.Fields); }
        public void Close()
        {
            inner.Dispose();
            // 4.8 drops the unknown "segments" file when it opens the index, so it is laid again on each close.
            if (path != null) { File.WriteAllText(System.IO.Path.Combine(path, FSDirectory.Marker), ""); }
        }
    }
    public class IndexReader
    {
        internal LI.IndexReader Inner;
        internal IndexReader(LI.IndexReader inner) { Inner = inner; }
        /// <summary>Null when the field keeps no term vector; a TermPositionVector when it keeps positions and offsets.</summary>
        public TermFreqVector GetTermFreqVector(int doc, string field)
        {
            LI.Terms terms = Inner.GetTermVector(doc, field);
            if (terms == null) { return null; }
            return terms.HasPositions && terms.HasOffsets ? new TermPositionVector(terms) : new TermFreqVector(terms);
        }
    }
    public class TermFreqVector
    {
        internal LI.Terms Inner;
        internal TermFreqVector(LI.Terms inner) { Inner = inner; }
    }
    public class TermPositionVector : TermFreqVector
    {
        internal TermPositionVector(LI.Terms inner) : base(inner) { }
    }
    public class Term
    {
        internal LI.Term Inner;
        public Term(string field, string text) { Inner = new LI.Term(field, text); }
    }
}

namespace Lucene.Net.Search
{
    using Lucene.Net.Documents;
    using Lucene.Net.Index;
    using Lucene.Net.Store;

    public class Query
    {
        internal LS.Query Inner;
        internal Query(LS.Query inner) { Inner = inner; }
    }
    public class TermQuery : Query
    {
        public TermQuery(Term t) : base(new LS.TermQuery(t.Inner)) { }
    }
    public class BooleanClause
    {
        public enum Occur { MUST, MUST_NOT, SHOULD }
        internal static LS.Occur ToInner(Occur o)
        {
            return o == Occur.MUST ? LS.Occur.MUST : o == Occur.MUST_NOT ? LS.Occur.MUST_NOT : LS.Occur.SHOULD;
        }
    }
    public class IndexSearcher
    {
        private LS.IndexSearcher inner;
        private IndexReader reader;
        public IndexSearcher(Directory d)
        {
            LI.DirectoryReader r = LI.DirectoryReader.Open(d.Inner);
            inner = new LS.IndexSearcher(r);
            reader = new IndexReader(r);
        }
        /// <summary>All hits, best first.</summary>
        public Hits Search(Query query)
        {
            return new Hits(inner, inner.Search(query.Inner, System.Math.Max(1, reader.Inner.MaxDoc)).ScoreDocs);
        }
        public IndexReader GetIndexReader() { return reader; }
        /// <summary>Closes the reader the searcher opened; the directory stays open.</summary>
        public void Close() { reader.Inner.Dispose(); }
    }
    public class Hits
    {
        private LS.IndexSearcher searcher;
        private LS.ScoreDoc[] docs;
        internal Hits(LS.IndexSearcher searcher, LS.ScoreDoc[] docs) { this.searcher = searcher; this.docs = docs; }
        public int Length() { return docs.Length; }
        public Document Doc(int n) { return new Document(searcher.Doc(docs[n].Doc)); }
        public int Id(int n) { return docs[n].Doc; }
    }
}

namespace Lucene.Net.QueryParsers
{
    using Lucene.Net.Analysis;
    using Lucene.Net.Search;

    public class QueryParser
    {
        private LQ.QueryParser inner;
        public QueryParser(string field, Analyzer a) { inner = new LQ.QueryParser(LuceneVersion.LUCENE_48, field, a.Inner); }
        public Query Parse(string query) { return new Query(inner.Parse(query)); }
    }
    public class MultiFieldQueryParser
    {
        public static Query Parse(string query, string[] fields, BooleanClause.Occur[] flags, Analyzer a)
        {
            LS.Occur[] occurs = System.Array.ConvertAll(flags, BooleanClause.ToInner);
            return new Query(LQ.MultiFieldQueryParser.Parse(LuceneVersion.LUCENE_48, query, fields, occurs, a.Inner));
        }
    }
}

namespace Lucene.Net.Highlight
{
    using Lucene.Net.Analysis;
    using Lucene.Net.Index;
    using Lucene.Net.Search;

    public class SimpleHTMLFormatter
    {
        internal LH.SimpleHTMLFormatter Inner;
        public SimpleHTMLFormatter(string pre, string post) { Inner = new LH.SimpleHTMLFormatter(pre, post); }
    }
    public class QueryScorer
    {
        internal LH.QueryScorer Inner;
        public QueryScorer(Query query) { Inner = new LH.QueryScorer(query.Inner); }
    }
    public class SimpleFragmenter
    {
        internal LH.SimpleFragmenter Inner;
        public SimpleFragmenter(int size) { Inner = new LH.SimpleFragmenter(size); }
    }
    public class Highlighter
    {
        private LH.Highlighter inner;
        public Highlighter(SimpleHTMLFormatter formatter, QueryScorer scorer) { inner = new LH.Highlighter(formatter.Inner, scorer.Inner); }
        public void SetTextFragmenter(SimpleFragmenter fragmenter) { inner.TextFragmenter = fragmenter.Inner; }
        public string GetBestFragments(TokenStream tokenStream, string text, int maxFragments, string separator)
        {
            return inner.GetBestFragments(tokenStream.Inner, text, maxFragments, separator);
        }
    }
    public class TokenSources
    {
        public static TokenStream GetTokenStream(TermPositionVector tpv) { return new TokenStream(LH.TokenSources.GetTokenStream(tpv.Inner)); }
    }
}
