/*
 * Adds a readable integer revision and a bool-returning copy attempt into another revisioned
 * request.
 */
namespace OBVEVO.SharpUtils.AsyncSearch;

public interface IRevisionedRequest : IRequest
{
    int Revision { get; }

    bool TryToCopyToIfNewer(IRevisionedRequest copyTask);
}
