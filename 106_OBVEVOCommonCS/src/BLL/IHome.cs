/*
 * Entry point that opens top-level transactions and supplies the clock business code reads.
 */
using System;

namespace OBVEVO.Common.CS.BLL
{
  public interface IHome
  {
    ITransaction StartTransaction();
    ITimeProvider TimeProvider { get; }
  }
}
