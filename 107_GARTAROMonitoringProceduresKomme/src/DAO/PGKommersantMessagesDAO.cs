/*
 * Reads and updates procedure notices in PostgreSQL through ADO.NET interfaces obtained from
 * DbConnectionUtils. Each public method opens its own connection, builds its command with a
 * private builder, runs it and maps rows by column name. Any failure is wrapped in
 * ApplicationException with the cause kept as the inner exception. The list and count queries
 * share one WHERE builder, which binds its own parameters, so the page and the total always use
 * the same filter. Notice state lives in the submit_message and submit_date columns of
 * ManagerProcedure, and a non-null date means submitted.
 */
using GARTARO.MonitoringProcedures.Seed;
using GARTARO.MonitoringProcedures.KommersantMessages.Models;
using GARTARO.DBHelpers;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace GARTARO.MonitoringProcedures.KommersantMessages.DAO
{
  internal class PGKommersantMessagesDAO : IKommersantMessagesDAO
  {
    /// <summary>
    /// Connection string for every connection, taken from configuration or passed to the second
    /// constructor.
    /// </summary>
    private string _connStr;

    public PGKommersantMessagesDAO()
    {
      _connStr = DbConnectionUtils.GetConnectionStringByConfig();
    }

    public PGKommersantMessagesDAO(string connStr)
    {
      _connStr = connStr;
    }

    public List<ProcedureInfo> GetContent(KommersantMessagesQuery query)
    {
      try
      {
        using (IDbConnection conn = DbConnectionUtils.GetPGConnection(_connStr))
        {
          conn.Open();
          // Rows are mapped one at a time with GetProcedureInfo, and an empty result gives an
          // empty list rather than null.
          using (IDbCommand cmd = GetPageListCommand(conn, query))
          {
            List<ProcedureInfo> procedures = new List<ProcedureInfo>();
            using (IDataReader reader = cmd.ExecuteReader())
            {
              while (reader.Read())
              {
                ProcedureInfo info = GetProcedureInfo(reader);
                procedures.Add(info);
              }
            }
            return procedures;
          }
        }
      }
      catch (Exception ex)
      {
        throw new ApplicationException("Произошла ошибка при получении списка процедур.", ex);
      }
    }

    public int GetProceduresCount(KommersantMessagesQuery query)
    {
      try
      {
        using (IDbConnection conn = DbConnectionUtils.GetPGConnection(_connStr))
        {
          conn.Open();
          using (IDbCommand cmd = GetProcedureCountCommand(conn, query))
          {
            // COUNT is cast to int4 in the SQL, so the scalar unboxes directly as Int32. A null or
            // DBNull result counts as zero.
            object result = cmd.ExecuteScalar();
            if (result == null || DBNull.Value.Equals(result))
              return 0;
            return (int)result;
          }
        }
      }
      catch (Exception ex)
      {
        throw new ApplicationException("Произошла ошибка при получении количества процедур.", ex);
      }
    }

    public SubmitionInfo GetSubmitionByManProcId(Guid manProcId)
    {
      try
      {
        using (IDbConnection conn = DbConnectionUtils.GetPGConnection(_connStr))
        {
          conn.Open();
          using (IDbCommand cmd = GetSubmitionCommand(conn, manProcId))
          {
            // When no row matches, the freshly created empty object is returned. If several rows
            // were read, the last one would win.
            SubmitionInfo info = new SubmitionInfo();
            using (IDataReader reader = cmd.ExecuteReader())
            {
              while (reader.Read())
              {
                info = GetSubmitionInfo(reader);
              }
            }
            return info;
          }
        }
      }
      catch (Exception ex)
      {
        throw new ApplicationException($"Произошла ошибка при получении объявления по процедуре {manProcId}", ex);
      }
    }

    public void UpdateSubmition(SubmitionInfo submition)
    {
      try
      {
        using (IDbConnection conn = DbConnectionUtils.GetPGConnection(_connStr))
        {
          conn.Open();
          // The number of affected rows is not checked, so an id that is not in the table simply
          // updates nothing.
          using (IDbCommand cmd = UpdateSubmitionCommand(conn, submition))
          {
            cmd.ExecuteNonQuery();
          }
        }
      }
      catch (Exception ex)
      {
        throw new ApplicationException($"Произошла ошибка при обновлении объявления по процедуре {submition.ManProcId}", ex);
      }
    }

    public int GetMailOutCount(Guid manProcId)
    {
      try
      {
        using (IDbConnection conn = DbConnectionUtils.GetPGConnection(_connStr))
        {
          conn.Open();
          using (IDbCommand cmd = GetMailOutCountCommand(conn, manProcId))
          {
            // Here COUNT(*) has no cast and comes back as a 64-bit value, so Convert.ToInt32 is
            // used instead of an unboxing cast.
            var res = cmd.ExecuteScalar();
            if (res == null || res == DBNull.Value)
              return 0;
            return Convert.ToInt32(res);
          }
        }
      }
      catch (Exception ex)
      {
        throw new ApplicationException($"Произошла ошибка при получении количества исходящей корреспонденции по процедуре {manProcId}", ex);
      }
    }

    private IDbCommand GetPageListCommand(IDbConnection conn, KommersantMessagesQuery query)
    {
      IDbCommand cmd = conn.CreateCommand();

      var sb = new StringBuilder();
      sb.Append("SELECT ");
      sb.Append("MP.manproc_id, D.name, MP.procedure_id, P.shortname, MP.closed, MP.verdict_id, MP.submit_date ");
      sb.Append("FROM ManagerProcedure MP ");
      sb.Append("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id ");
      sb.Append("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id ");

      // The WHERE builder always emits the procedure-type and submitted-state conditions, so the
      // clause is never empty here. It adds its parameters to this same command.
      string whereClause = GetKommersantMessagesWhereClause(cmd, query);
      if (!string.IsNullOrEmpty(whereClause))
        sb.AppendLine("WHERE " + whereClause);

      string orderClause = GetKommersantMessagesOrderByClause(query);
      sb.AppendLine("ORDER BY " + orderClause);
      // A limit or offset of zero or less is left out. For example, Limit 10 and Offset 20 give
      // the third page of ten rows. Both values are integers, so they are written straight into
      // the text.
      if (query.Limit > 0)
        sb.AppendLine($"LIMIT {query.Limit}");
      if (query.Offset > 0)
        sb.AppendLine($"OFFSET {query.Offset}");

      cmd.CommandText = sb.ToString();
      return cmd;
    }

    private IDbCommand GetProcedureCountCommand(IDbConnection conn, KommersantMessagesQuery query)
    {
      IDbCommand cmd = conn.CreateCommand();

      var sb = new StringBuilder();
      // Uses the same joins and WHERE builder as the page query but has no ORDER BY, LIMIT or
      // OFFSET, so it gives the total across all pages.
      sb.Append("SELECT COUNT(*)::int4 ");
      sb.Append("FROM ManagerProcedure MP ");
      sb.Append("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id ");
      sb.Append("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id ");

      string whereClause = GetKommersantMessagesWhereClause(cmd, query);
      if (!string.IsNullOrEmpty(whereClause))
        sb.AppendLine("WHERE " + whereClause);

      cmd.CommandText = sb.ToString();

      return cmd;
    }

    private IDbCommand GetSubmitionCommand(IDbConnection conn, Guid manProcId)
    {
      IDbCommand cmd = conn.CreateCommand();

      var sb = new StringBuilder();
      sb.AppendLine("SELECT manproc_id, submit_date, submit_message FROM ManagerProcedure");
      sb.AppendLine("WHERE manproc_id = @manproc_id");
      // The id is bound as a parameter rather than written into the SQL text.
      cmd.AddParameterWithValue("@manproc_id", DbType.Guid, manProcId);
      cmd.CommandText = sb.ToString();

      return cmd;
    }

    private IDbCommand UpdateSubmitionCommand(IDbConnection conn, SubmitionInfo submition)
    {
      IDbCommand cmd = conn.CreateCommand();

      var sb = new StringBuilder();
      sb.AppendLine("UPDATE ManagerProcedure");
      sb.AppendLine("SET submit_message = @message, submit_date = @date");
      sb.AppendLine("WHERE manproc_id = @id");
      cmd.AddParameterWithValue("@message", DbType.String, submition.Message);
      // IsSubmited decides the date. True stamps the current local time at every save. False
      // writes NULL, which puts the procedure back among the unsubmitted ones in the list filter.
      if (submition.IsSubmited)
        cmd.AddParameterWithValue("@date", DbType.DateTime, DateTime.Now);
      else
        cmd.AddParameterWithValue("@date", DbType.DateTime, DBNull.Value);
      cmd.AddParameterWithValue("@id", DbType.Guid, submition.ManProcId);
      cmd.CommandText = sb.ToString();

      return cmd;
    }

    private IDbCommand GetMailOutCountCommand(IDbConnection conn, Guid manProcId)
    {
      IDbCommand cmd = conn.CreateCommand();
      var sb = new StringBuilder();
      sb.AppendLine("SELECT COUNT(*)");
      sb.AppendLine("FROM MailOut");
      sb.AppendLine("WHERE manproc_id = @id");
      // Counts every MailOut row of the procedure, whatever its type or recipient.
      cmd.AddParameterWithValue("@id", DbType.Guid, manProcId);
      cmd.CommandText = sb.ToString();

      return cmd;
    }

    private string GetKommersantMessagesWhereClause(IDbCommand cmd, KommersantMessagesQuery query)
    {
      var sb = new StringBuilder();
      // по арбитражному управляющему
      if (query.ManagerId.HasValue)
      {
        sb.Append("MP.manager_id = @manager_id ");
        cmd.AddParameterWithValue("@manager_id", DbType.Guid, query.ManagerId.Value);
      }
      // по типу процедуры
      // если задана конкретная процедура - поискать ее
      if (query.ProcedureTypeId.HasValue)
      {
        if (sb.Length > 0)
          sb.Append("AND ");
        sb.Append("MP.procedure_id = @procedure_id ");
        cmd.AddParameterWithValue("@procedure_id", DbType.Guid, query.ProcedureTypeId.Value);
      }
      // если из какойто группы - исключить процедуры до банкротства
      else
      {
        if (sb.Length > 0)
          sb.Append("AND ");
        // Four fixed ids are bound as @procedure_id0 to @procedure_id3, giving NOT IN
        // (@procedure_id0, @procedure_id1, @procedure_id2, @procedure_id3). A comma goes only
        // between items.
        sb.Append("MP.procedure_id NOT IN (");
        var excludedProcIds = new Guid[] {
          Guid.Parse("00000001-0000-0000-0000-000000000000"),
          Guid.Parse("00000002-0000-0000-0000-000000000000"),
          Guid.Parse("00000003-0000-0000-0000-000000000000"),
          Guid.Parse("00000004-0000-0000-0000-000000000000") };
        for (int i = 0; i < excludedProcIds.Length; i++)
        {
          string paramName = $"@procedure_id{i}";
          sb.Append(paramName);
          if (i + 1 < excludedProcIds.Length)
          {
            sb.Append(", ");
          }
          cmd.AddParameterWithValue(paramName, DbType.Guid, excludedProcIds[i]);
        }
        sb.Append(") ");

      }
      // показывать процедуры - активные/закрытые/все
      if (query.ShowProcedures != ProceduresCloseTypes.All)
      {
        if (sb.Length > 0)
          sb.Append("AND ");
        sb.Append("MP.closed = @closed ");
        // OnlyClosed binds true, and any other non-All value binds false, which keeps only
        // procedures that are not closed.
        var closed = query.ShowProcedures == ProceduresCloseTypes.OnlyClosed;
        cmd.AddParameterWithValue("@closed", DbType.Boolean, closed);
      }
      // по наименованию должника
      if (!string.IsNullOrEmpty(query.ProcedureNameSearch))
      {
        if (sb.Length > 0)
          sb.Append("AND ");
        // The debtor name and the short procedure name are joined as "name, shortname" and matched
        // anywhere in that string, ignoring case through ILIKE.
        sb.Append("D.name || ', ' || P.shortname ILIKE @procedure_name ");
        // For example, a search for 50% becomes the pattern %50\%%, so the user's percent sign is
        // matched literally.
        cmd.AddParameterWithValue("@procedure_name", DbType.String, $"%{FixLikeString(query.ProcedureNameSearch)}%");
      }
      // по номеру дела
      if (!string.IsNullOrEmpty(query.CaseNumberSearch))
      {
        if (sb.Length > 0)
          sb.Append("AND ");
        sb.Append("MP.verdict_id ILIKE @verdict_id ");
        cmd.AddParameterWithValue("@verdict_id", DbType.String, $"%{FixLikeString(query.CaseNumberSearch)}%");
      }
      // по дате направления
      if (query.SubmitDateSearch != null && query.SubmitDateSearch.HasValue)
      {
        if (sb.Length > 0)
          sb.Append("AND ");
        sb.Append("MP.submit_date >= @submit_date0 AND MP.submit_date < @submit_date1 ");
        // For 05.03 the range runs from 05.03 00:00, included, to 06.03 00:00, excluded.
        DateTime value = query.SubmitDateSearch.Value.Date;
        // Only the date part is kept, so a search value that carries a time of day still selects
        // that whole day.
        cmd.AddParameterWithValue("@submit_date0", DbType.Date, value);
        cmd.AddParameterWithValue("@submit_date1", DbType.Date, value.AddDays(1));
      }
      if (sb.Length > 0)
        sb.Append("AND ");
      // The submitted-state condition is always added. ShowSubmitted true lists procedures that
      // have a date and false lists those without one, so the two kinds never appear in the same
      // list.
      if (query.ShowSubmitted)
        sb.Append("MP.submit_date is not null");
      else
        sb.Append("MP.submit_date Is Null");

      return sb.ToString();
    }

    private string GetKommersantMessagesOrderByClause(KommersantMessagesQuery query)
    {
      var sb = new StringBuilder();
      // closed sorts ascending, so open rows (false) come before closed ones (true). The optional
      // submit-date order comes next, and the debtor name breaks any remaining ties.
      sb.Append("MP.closed ASC ");
      if (query.SortBySubmitDate != Seed.Enums.SortOrder.None)
      {
        var sortOrder = query.SortBySubmitDate == Seed.Enums.SortOrder.Ascending ? "ASC" : "DESC";
        sb.Append(", MP.submit_date " + sortOrder);
      }
      sb.Append(", D.name ASC ");

      return sb.ToString();
    }

    private string FixLikeString(string likeString)
    {
      if (likeString == null)
        return "";
      // Backslash is PostgreSQL's default LIKE escape, so % and _ typed by the user match
      // themselves. A null input becomes an empty string.
      likeString = likeString.Replace("%", "\\%").Replace("_", "\\_");
      return likeString;
    }

    private ProcedureInfo GetProcedureInfo(IDataReader reader)
    {
      ProcedureInfo info = new ProcedureInfo();
      // Columns are matched by name, so their order in the SELECT does not matter. NULL columns
      // are skipped and leave the property at its default.
      for (int i = 0; i < reader.FieldCount; i++)
      {
        if (reader.IsDBNull(i))
          continue;
        switch (reader.GetName(i))
        {
          case "manproc_id":
            info.ManprocId = reader.GetGuid(i);
            break;
          case "name":
            info.DebtorName = reader.GetString(i);
            break;
          case "procedure_id":
            info.ProcedureTypeId = reader.GetGuid(i);
            break;
          case "shortname":
            info.ProcedureTypeName = reader.GetString(i);
            break;
          case "verdict_id":
            info.CaseNumber = reader.GetString(i);
            break;
          case "submit_date":
            info.SubmitDate = reader.GetDateTime(i);
            break;
          case "closed":
            info.IsClosed = reader.GetBoolean(i);
            break;
        }
      }
      return info;
    }

    public SubmitionInfo GetSubmitionInfo(IDataReader reader)
    {
      SubmitionInfo info = new SubmitionInfo();
      // Uses the same name-based mapping as GetProcedureInfo. submit_date only sets IsSubmited,
      // which is true for any non-null date other than DateTime's default. A NULL date leaves
      // IsSubmited at its default, and the date itself is not kept.
      for (int i = 0; i < reader.FieldCount; i++)
      {
        if (reader.IsDBNull(i))
          continue;
        switch (reader.GetName(i))
        {
          case "manproc_id":
            info.ManProcId = reader.GetGuid(i);
            break;
          case "submit_message":
            info.Message = reader.GetString(i);
            break;
          case "submit_date":
            DateTime dt = reader.GetDateTime(i);
            info.IsSubmited = dt != default(DateTime);
            break;
        }
      }
      return info;
    }
  }
}
