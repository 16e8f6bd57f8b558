/*
 * Contract for objects that begin an edit within a transaction the caller supplies.
 */
namespace OBVEVO.Common.CS.BLL
{
  public interface IEditable
  {
    void StartEdit(ITransaction t);
  }
}
