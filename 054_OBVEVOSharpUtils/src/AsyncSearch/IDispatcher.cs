/*
 * Declares two setter-only contracts: a callback taking an int and an object, and request
 * conditions.
 */
namespace OBVEVO.SharpUtils.AsyncSearch;

public interface IDispatcher
{
    System.Action<int, object> OnFindPortion { set; }
}

public interface IRequest
{
    object Conditions { set; }
}
