/*
 * Describes one search hit: its Lucene document, relevance score and display group.
 */
using Lucene.Net.Documents;

namespace OBVEVO.Search
{
    public interface ISearchResult
    {
        Document Document { get; }
        float Score { get; }
        SearchResultGroup Group { get; }
    }
}
