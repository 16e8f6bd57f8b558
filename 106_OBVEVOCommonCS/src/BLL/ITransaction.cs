/*
 * Transaction contract offering commit, rollback, a nested start and an untyped sequence of
 * warnings.
 */
using System.Collections.Generic;

namespace OBVEVO.Common.CS.BLL
{
  public interface ITransaction
  {
    void Commit();

    void Rollback();

    ITransaction StartTransaction();

    System.Collections.IEnumerable Warnings { get;}
  }
}
