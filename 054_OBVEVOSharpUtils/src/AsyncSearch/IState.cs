/*
 * Exposes the State enum as a readable and writable value on an implementing object.
 */
namespace OBVEVO.SharpUtils.AsyncSearch;

public interface IState
{
    State State { get; set; }
}
