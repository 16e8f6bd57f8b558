using Lucene.Net.Index;
using Lucene.Net.QueryParsers;
using Lucene.Net.Search;
using Lucene.Net.Highlight;
using Lucene.Net.Store;
using log4net;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace OBVEVO.Search
{
    /// <summary>
    /// Searching index files
    /// </summary>
    public class FileSearcher
    {
        /// <summary>
        /// Index folder path only. Every Find and UpdateQuery opens and closes the folder again, so
        /// no index handle is kept between searches.
        /// </summary>
        readonly string _directory;
        protected ILog _log = LogManager.GetLogger(typeof(FileSearcher));

        /// <summary>
        /// Query built by the last UpdateQuery call. Find and the Highlight methods share it, so
        /// highlighting always marks the terms of the most recent search on this instance.
        /// </summary>
        private Query prycitQuery;

        private static string[] searchFields = new[]
        {
            "name",
            "content"
        };

        /// <summary>
        /// Search
        /// </summary>
        /// <param name="dirIndex">Фолдер с индексными файлами</param>
        public FileSearcher(string dirIndex)
        {
            _directory = dirIndex;
            // This is a process-wide static limit. Wildcard and prefix terms expand into one
            // clause per matching index term. Raising the limit keeps large expansions from
            // throwing TooManyClauses.
            BooleanQuery.SetMaxClauseCount(Int32.MaxValue);
        }

        /// <summary>
        /// Find the query in the index working folder
        /// </summary>
        /// <param name="query">The query is translated by a query parser using language Lucene</param>
        public List<DocumentBase> Find(string query)
        {
            return Find(query, SearchResultGroup.All);
        }
        /// <summary>
        /// Find the query in the index working folder
        /// </summary>
        /// <param name="query">The query is translated by a query parser using language Lucene</param>
        /// <param name="group">Group</param>
        public List<DocumentBase> Find(string query, SearchResultGroup group)
        {
            // An empty query returns nothing without opening the index. The query from the
            // previous call stays in place for highlighting.
            if (string.IsNullOrEmpty(query))
                return new List<DocumentBase>();
            // Make a new query
            UpdateQuery(query, group);

            FSDirectory directory = null;
            IndexSearcher searcher = null;
            try
            {
                // The searcher is opened read-only.
                directory = FSDirectory.Open(new DirectoryInfo(_directory));
                searcher = new IndexSearcher(directory, true);
                return Find(searcher);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                // The searcher is closed before the directory it reads from.
                if (searcher != null) searcher.Close();
                if (directory != null) directory.Close();
            }
        }
        /// <summary>
        /// Обновление поискового запроса
        /// </summary>
        /// <param name="query">Запрос на языке Lucene</param>
        /// <param name="group">Группа</param>
        public void UpdateQuery(string query, SearchResultGroup group)
        {
            FSDirectory directory = null;
            IndexReader reader = null;
            try
            {
                directory = FSDirectory.Open(new DirectoryInfo(_directory));
                // The reader is needed only to rewrite the query. The rewritten query holds
                // concrete terms and can be used after this reader is closed.
                reader = IndexReader.Open(directory, true);
                prycitQuery = GetQuery(reader, query, group);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (reader != null) reader.Close();
                if (directory != null) directory.Close();
            }
        }

        private List<DocumentBase> Find(IndexSearcher searcher)
        {
            // Execute the search with a fresh indexSearcher
            var documents = searcher.Search(prycitQuery, 100).scoreDocs;
            // Only the top 100 hits by score are returned.
            return documents.Select(sd => DocumentBase.Create(searcher.Doc(sd.doc), false, sd.score)).ToList();
        }
        /// <summary>
        /// Получить фрагменты поля content с подсветкой совпадений
        /// </summary>
        /// <param name="doc">Найденный документ</param>
        public string HighlightContent(DocumentBase doc)
        {
            return Highlight("content", doc);
        }
        /// <summary>
        /// Получить фрагменты поля name с подсветкой совпадений
        /// </summary>
        public string HighlightTitle(DocumentBase doc)
        {
            var res = Highlight("name", doc);
            // If no query term matches in the name, the plain name is shown instead.
            return string.IsNullOrEmpty(res) ? doc.Name : res;
        }

        /// <summary>
        ///  Получить фрагменты поля с подсветкой совпадений
        /// </summary>
        public string Highlight(string field, DocumentBase doc)
        {
            // Returns null for a field that is not stored, and that ends in an empty string.
            return Highlight(field, doc.Document.Get(field));
        }
        /// <summary>
        /// Получить фрагменты поля с подсветкой совпадений
        /// </summary>
        public string Highlight(string field, string text)
        {
            if (text == null || prycitQuery == null)
                return string.Empty;

            // SimpleHTMLFormatter wraps each match in bold tags. Fragments are about 50
            // characters, and at most 2 are joined by "...".
            var highlighter = new Highlighter(new SimpleHTMLFormatter(), new QueryScorer(prycitQuery));
            highlighter.SetTextFragmenter(new SimpleFragmenter(50));

            // Uses the same analyzer as indexing, so the token offsets line up with the query
            // terms.
            var tokenStream = FileIndexer.Analyzer.TokenStream(field, new StringReader(text));
            if (tokenStream == null)
                return string.Empty;
            var best = highlighter.GetBestFragments(tokenStream, text, 2, "...");
            return FilterPlainText(best);
        }

        /// <summary>
        /// Получить запрос для поиска
        /// </summary>
        private Query GetQuery(IndexReader reader, string q, SearchResultGroup group)
        {
            // Make a new query with query parser
            var parser = new MultiFieldQueryParser(Lucene.Net.Util.Version.LUCENE_29, searchFields, FileIndexer.Analyzer);
            // With AND, "a b" requires both words, and each word may match in either name or
            // content.
            parser.SetDefaultOperator(QueryParser.Operator.AND);
            // Allows patterns such as "*abc". These scan the whole term list.
            parser.SetAllowLeadingWildcard(true);
            // Scoring rewrite turns wildcards into real term clauses, so QueryScorer can find
            // terms to highlight.
            parser.SetMultiTermRewriteMethod(MultiTermQuery.SCORING_BOOLEAN_QUERY_REWRITE);
            Query q0 = parser.Parse(q);

            var q1 = new BooleanQuery();
            q1.Add(q0, BooleanClause.Occur.MUST);

            if (group != SearchResultGroup.All)
            {
                // Add the additional query to show Public or current User files
                Query q2 = new TermQuery(new Term("group", ((byte)group).ToString()));
                q1.Add(q2, BooleanClause.Occur.MUST);
            }
            _log.DebugFormat("search query: {0}", q1.ToString());

            // Get the rewritten query
            return q1.Rewrite(reader);
        }
        /// <summary>
        /// Вырезание служебных символов из запакуемого материала
        /// </summary>
        /// <param name="text"> запакованные материалы  </param>
        private string FilterPlainText(string text)
        {
            if (text == null)
                return null;

            // Line breaks, vertical tabs, non-breaking spaces and tabs become spaces, e.g.
            // "a\r\n\tb" becomes "a  b" and then "a b".
            text = text.Replace("\r\n", " ").Replace("\v", " ").Replace("\n", " ").Replace("\u00a0", " ");
            text = System.Text.RegularExpressions.Regex.Replace(text, "\t", " ");
            // Replacing repeats until no double space is left. A single pass would turn three
            // spaces into two.
            while (text.IndexOf("  ") > -1)
                text = text.Replace("  ", " ");
            return text.Trim();
        }
    }
}
