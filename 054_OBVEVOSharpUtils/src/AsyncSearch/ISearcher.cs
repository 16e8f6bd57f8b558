/*
 * A disposable searcher that returns a non-generic sequence for an untyped conditions object.
 */
using System;
using System.Collections;

namespace OBVEVO.SharpUtils.AsyncSearch;

public interface ISearcher : IDisposable
{
    IEnumerable Find(object Conditions);
}
