/*
 * Loads every DeptorsDebt row and replaces a null in any of four money columns (ExactSumm,
 * sum_debited, sum_exacted, sum_repaid_debtor) with 0. It then writes the changed rows back
 * through a data adapter that uses a parameterised UPDATE keyed by ID. Update has to run first,
 * because it stores the connection and transaction in fields that UpdateDebts, SaveDebts and
 * CreateUpdateCommand read. Any failure is rethrown as a plain Exception that wraps the original.
 */
using System;
using System.Data;
using System.Text;
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;

namespace OBVEVO.DBUpdate.DebtorDebt
{
  /// <summary>
  /// Обновление дебиторской задолженности
  /// </summary>
  public class DebtorDebtUpdate32104to3220
  {
    #region Private fields
    private readonly ILog log = LogManager.GetLogger(typeof(DebtorDebtUpdate32104to3220));
    /// <summary>
    /// Set by Update before any other method runs; the private methods read these fields rather
    /// than their own parameters.
    /// </summary>
    private IDbConnection dbConnection;
    private IDbTransaction transaction;
    #endregion

    /// <summary>
    /// Обновление дебиторской задолженности
    /// </summary>
    public void Update(IDbConnection connection, IDbTransaction updateTrans)
    {
      this.log.InfoFormat("Обновление дебиторской задолженности. Версия {0}", "3.210.4-- 3.220");
      this.dbConnection = connection;
      this.transaction = updateTrans;
      this.UpdateDebts(connection, updateTrans);
    }

    /// <summary>
    /// Обновление дебиторской задолженности
    /// </summary>
    /// <param name="connection">Соединение с БД</param>
    /// <param name="trans">Транзакция</param>
    private void UpdateDebts(IDbConnection connection, IDbTransaction trans)
    {
      try
      {
        var query = new StringBuilder();
        query.Append("SELECT * ");
        query.Append("FROM DeptorsDebt");
        using (var command = connection.CreateCommand())
        {
          command.CommandText = query.ToString();
          command.Transaction = this.transaction;
          var adapter = this.dbConnection.GetAdapter();
          adapter.SelectCommand = command;
          var ds = new DeptorsDebtDS();
          adapter.TableMappings.Add("Table", "DeptorsDebt");
          adapter.Fill(ds);
          // Only rows with a null in one of the four columns become Modified; rows that are
          // already complete stay Unchanged, and the adapter sends no UPDATE for them.
          foreach (var row in ds.DeptorsDebt)
          {
            if (row.IsExactSummNull())
              row.ExactSumm = 0;
            if (row.Issum_debitedNull())
              row.sum_debited = 0;
            if (row.Issum_exactedNull())
              row.sum_exacted = 0;
            if (row.Issum_repaid_debtorNull())
              row.sum_repaid_debtor = 0;
          }
          // Saving happens while the select command is still in scope, and both the read and the
          // write run in the same transaction.
          this.SaveDebts(ds);
        }
      }
      catch (Exception exception)
      {
        throw new Exception("Ошибка при обновлении данных деботорской задолженности до версии 3.22", exception);
      }
    }

    /// <summary>
    /// Обновление дебиторской задолженности
    /// </summary>
    /// <param name="ds">Дебиторская задолженность</param>
    private void SaveDebts(DeptorsDebtDS ds)
    {
      try
      {
        var adapter = this.dbConnection.GetAdapter();
        adapter.TableMappings.Add("Table", "DeptorsDebt");
        // Only an UpdateCommand is set, which is enough because the loop above only modifies rows
        // and never adds or deletes any.
        adapter.UpdateCommand = this.CreateUpdateCommand();
        adapter.UpdateCommand.Transaction = this.transaction;
        adapter.Update(ds);
      }
      catch (Exception ex)
      {
        throw new BOException("Произошла ошибка при обновлении дебиторской задолженности", ex);
      }
    }

    private IDbCommand CreateUpdateCommand()
    {
      IDbCommand deptorDebtUpdateCommand = dbConnection.CreateCommand();
      deptorDebtUpdateCommand.CommandText =
          @"UPDATE DeptorsDebt SET ExactSumm = @ExactSumm, sum_debited = @sum_debited, " +
          " sum_exacted = @sum_exacted, sum_repaid_debtor = @sum_repaid_debtor WHERE ID = @ID";
      // For each modified row, every parameter takes its value from the column named in the last
      // argument, and WHERE ID = @ID picks that row by its key.
      deptorDebtUpdateCommand.AddParameterWithoutValue("@ExactSumm", DbType.Currency, 0, "ExactSumm");
      deptorDebtUpdateCommand.AddParameterWithoutValue("@sum_debited", DbType.Currency, 0, "sum_debited");
      deptorDebtUpdateCommand.AddParameterWithoutValue("@sum_exacted", DbType.Currency, 0, "sum_exacted");
      deptorDebtUpdateCommand.AddParameterWithoutValue("@sum_repaid_debtor", DbType.Currency, 0, "sum_repaid_debtor");
      deptorDebtUpdateCommand.AddParameterWithoutValue("@ID", DbType.Guid, 0, "ID");
      return deptorDebtUpdateCommand;
    }
  }
}
