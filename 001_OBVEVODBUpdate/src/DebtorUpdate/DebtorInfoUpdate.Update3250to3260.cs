/*
 * Updates natural-person debtors. It selects Deptor rows whose category equals one fixed value and
 * marks each of them employable. Where a row's json holds a non-null "dependents" array, it sets
 * livingWageType on every dependent to a fixed value and stores the re-serialised JSON. The rows
 * are written back with a single UPDATE keyed by deptor_id, and only when there is at least one
 * row and at least one modification. Every step uses the caller's transaction.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Text;
using System.Web.Script.Serialization;
using log4net;
using OBVEVO.Data;

namespace OBVEVO.DBUpdate.DebtorUpdate
{
  public class DebtorInfoUpdate
  {
    #region Private fields

    private readonly ILog log = LogManager.GetLogger(typeof(DebtorInfoUpdate));

    #endregion

    /// <summary>
    /// Обновление информации о должниках
    /// </summary>
    public void Update(IDbConnection conn, IDbTransaction updateTrans)
    {
      var deptorDS = this.GetDeptors(conn, updateTrans);
      this.UpdateDeptorsInfo(deptorDS);
      // SaveDeptors is skipped when the category has no debtors or when no row is marked Modified.
      if (deptorDS.Deptor.Count > 0 && deptorDS.HasChanges(DataRowState.Modified))
      {
        this.SaveDeptors(deptorDS, conn, updateTrans);
      }
    }

    /// <summary>
    /// Получение должников
    /// </summary>
    private DeptorDS GetDeptors(IDbConnection connection, IDbTransaction updateTrans)
    {
      var query = new StringBuilder();
      query.Append("SELECT * FROM Deptor ");
      query.Append("WHERE category = @category");
      try
      {
        using (var command = connection.CreateCommand())
        {
          command.Transaction = updateTrans;
          command.CommandText = query.ToString();
          command.AddWithValue("@category", "Физическое лицо");
          var adapter = connection.GetAdapter();
          adapter.SelectCommand = command;
          adapter.TableMappings.Add("Table", "Deptor");
          var ds = new DeptorDS();
          adapter.Fill(ds);
          return ds;
        }
      }
      catch (Exception ex)
      {
        throw new BOException("Произошла ошибка при получении должников", ex);
      }
    }

    /// <summary>
    /// Обновление информации о должниках
    /// </summary>
    private void UpdateDeptorsInfo(DeptorDS ds)
    {
      var jss = new JavaScriptSerializer();
      foreach (DeptorDS.DeptorRow row in ds.Deptor)
      {
        // Every selected debtor is marked employable, whether or not it has json.
        row.is_employable = true;
        if (!row.IsjsonNull())
        {
          var json = row.json;
          var jsonObj = jss.Deserialize<Dictionary<string, object>>(json);
          if (jsonObj != null)
          {
            if (jsonObj.ContainsKey("dependents") && jsonObj["dependents"] != null)
            {
              // JavaScriptSerializer turns JSON arrays into ArrayList and objects into
              // Dictionary<string, object>; a dependents value of any other shape makes this cast
              // or the loop throw InvalidCastException, which nothing here catches, so the whole
              // update stops.
              var arrayList = (ArrayList)jsonObj["dependents"];
              foreach (Dictionary<string, object> dependent in arrayList)
              {
                // Any existing livingWageType is overwritten, e.g.
                // {"dependents":[{"livingWageType":"x"},{}]} ends up with the fixed value in both
                // entries.
                dependent["livingWageType"] = "полный";
              }
              jsonObj["dependents"] = arrayList;
              // json is rewritten only when dependents is present and non-null; otherwise the
              // column keeps its original text.
              row.json = jss.Serialize(jsonObj);
            }
          }
        }
      }
    }

    /// <summary>
    /// Обновление должников
    /// </summary>
    private void SaveDeptors(DeptorDS ds, IDbConnection connection, IDbTransaction updateTrans)
    {
      // Both changed columns are written, matching rows by deptor_id; only Modified rows are sent,
      // because no insert or delete command is set.
      var query = @"UPDATE Deptor SET is_employable = @is_employable, json = @json WHERE deptor_id = @deptor_id";
      try
      {
        using (var command = connection.CreateCommand())
        {
          command.CommandText = query;
          command.AddParameterWithoutValue("@is_employable", DbType.Boolean, 0, "is_employable");
          command.AddParameterWithoutValue("@json", DbType.String, 0, "json");
          command.AddParameterWithoutValue("@deptor_id", DbType.Guid, 0, "deptor_id");
          command.Transaction = updateTrans;
          var adapter = connection.GetAdapter();
          adapter.TableMappings.Add("Table", "Deptor");
          adapter.UpdateCommand = command;
          adapter.Update(ds);
        }
      }
      catch (Exception ex)
      {
        throw new BOException("Произошла ошибка при обновлении данных о должнике", ex);
      }
    }

  }
}
