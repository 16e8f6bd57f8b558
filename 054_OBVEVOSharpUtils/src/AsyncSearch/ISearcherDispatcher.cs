/*
 * Combines IRevisionedRequestDispatcher with the request and dispatcher contracts, and adds a
 * readable and writable searcher.
 */
namespace OBVEVO.SharpUtils.AsyncSearch;

public interface ISearcherDispatcher : IRevisionedRequestDispatcher, IRevisionedRequest, IRequest, IDispatcher
{
    ISearcher Searcher { get; set; }
}
