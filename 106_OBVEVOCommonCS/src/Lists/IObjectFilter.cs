/*
 * Predicate contract that decides whether a given object passes the filter.
 */
using System;

namespace OBVEVO.Common.CS.Lists
{
  public interface IObjectFilter
  {
    bool IsOkFor(Object o);

  }
}
