namespace OBVEVO.SharpUtils.AsyncSearch;

/// <summary>
/// A dispatcher that takes the search conditions itself and reports found portions with the revision of the search.
/// </summary>
public interface IRevisionedRequestDispatcher : IRevisionedRequest, IDispatcher
{
}
