/*
 * Kinds of value a grid column can present: text, short date, currency or boolean.
 */
using System;

namespace OBVEVO.Common.CS.UI.Grids
{
  public enum GridColumnTypes
  {
    String,
    ShortDate,
    Currency,
    Boolean
  }
}
