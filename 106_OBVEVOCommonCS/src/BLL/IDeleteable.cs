/*
 * Contract for objects that delete themselves within a transaction the caller supplies.
 */
namespace OBVEVO.Common.CS.BLL
{
  public interface IDeleteable
  {
    void Delete(ITransaction t);
  }
}
