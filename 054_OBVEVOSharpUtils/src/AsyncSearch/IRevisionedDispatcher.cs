/*
 * Adds a setter-only revisioned request to listen to onto the dispatcher contract.
 */
namespace OBVEVO.SharpUtils.AsyncSearch;

public interface IRevisionedDispatcher : IDispatcher
{
    IRevisionedRequest RequestToListenTo { set; }
}
