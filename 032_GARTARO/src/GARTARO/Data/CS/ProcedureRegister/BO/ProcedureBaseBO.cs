/*
 * Holds the connection that the registration BO subclasses share for their DAO calls.
 */
using System.Data;

namespace GARTARO.Data.CS.ProcedureRegister.BO
{
  public abstract class ProcedureBaseBO
  {
    protected IDbConnection _connection;
    public ProcedureBaseBO(IDbConnection connection)
    {
      _connection = connection;
    }
  }
}
