/*
 * Declares a readable and writable integer pause value for an implementing object.
 */
namespace OBVEVO.SharpUtils.AsyncSearch;

public interface ICustomPaused
{
    int pause { get; set; }
}
