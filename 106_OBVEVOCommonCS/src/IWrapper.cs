/*
 * Contract for turning any object into a wrapped object, with an untyped result.
 */
using System;

namespace OBVEVO.Common.CS
{
  public interface IWrapper
  {
    Object Wrap(Object o);
  }
}
