/*
 * Reads loosely typed database row values as trimmed strings, booleans and Guids, builds and
 * cleans contact names, and runs parameterized inserts. ExecuteOleInsert has the caller add
 * parameters first, then ToProviderSql rewrites each "?" from those parameters' names in order.
 * Failures come back as a plain Exception carrying only the message.
 */
using System;
using System.Data;

using valvinia.db;

namespace valvinia.soldebex.test.bind
{
  public partial class Tested_over_gartaro_db : MarshalByRefObject, valvinia.mod.soldebex.bind_gartaro.IМетоды,
                                            valvinia.mod.bind_gartaro.IГенератор_документов, IDisposable
  {
    /// <summary>
    /// Only the last name is returned unless type_id parses to ContactTypePerson; for a person with
    /// lastname " X ", firstname "Y" and no middlename, the result is "X Y".
    /// </summary>
    static string GetContactFullName(dynamic row)
    {
      string fname = ToNullableString(row.lastname) ?? string.Empty;
      Guid? contactTypeId = TryParseGuid(row.type_id);
      if (!contactTypeId.HasValue || contactTypeId != ContactTypePerson)
        return fname;

      string name = ToNullableString(row.firstname);
      string patronymic = ToNullableString(row.middlename);

      if (!string.IsNullOrEmpty(name))
        fname += " " + name;

      if (!string.IsNullOrEmpty(patronymic))
        fname += " " + patronymic;

      return fname;
    }

    static string NormalizeContactName(string contactName)
    {
      if (string.IsNullOrEmpty(contactName))
        return string.Empty;

      // Trimming happens before the removals, so stripped characters can leave edge spaces. The
      // double-space replace makes one pass, so four spaces become two.
      var sb = new System.Text.StringBuilder(contactName.Trim());
      sb.Replace("«", "");
      sb.Replace("»", "");
      sb.Replace(@"\", "");
      sb.Replace("/", "");
      sb.Replace("<", "");
      sb.Replace(">", "");
      sb.Replace("?", "");
      sb.Replace("\"", "");
      sb.Replace("|", "");
      sb.Replace(":", "");
      sb.Replace("*", "");
      sb.Replace("  ", " ");

      return sb.ToString();
    }

    static bool ToBool(object value)
    {
      if (value == null || value is DBNull)
        return false;

      if (value is bool b)
        return b;

      // Non-bool values go through Convert.ToInt32, so "1" gives true, and a non-numeric string
      // throws.
      return Convert.ToInt32(value) != 0;
    }

    static string Truncate(string value, int maxLength)
    {
      // Null or empty input comes back unchanged, and a negative maxLength makes Substring throw.
      if (string.IsNullOrEmpty(value) || value.Length <= maxLength)
        return value;

      return value.Substring(0, maxLength);
    }

    static string ToNullableString(object value)
    {
      if (value == null || value is DBNull)
        return null;

      var s = Convert.ToString(value);
      // Whitespace-only text gives null, so callers can fall back with ??.
      return string.IsNullOrWhiteSpace(s)
        ? null
        : s.Trim();
    }

    static Guid? TryParseGuid(object value)
    {
      if (value == null || value is DBNull)
        return null;

      // Guid.Empty counts as absent here and in the parsed branch.
      if (value is Guid guid)
        return guid == Guid.Empty ? (Guid?)null : guid;

      var text = Convert.ToString(value);
      if (Guid.TryParse(text, out guid) && guid != Guid.Empty)
        return guid;

      return null;
    }

    void ExecuteOleInsert(string sql, Action<IDbCommand> addParams)
    {
      using (IDbCommand cmd = c.dbconnection().CreateCommand())
      {
        addParams(cmd);
        // This must follow addParams, because the rewrite reads the parameter names.
        cmd.CommandText = ToProviderSql(sql, cmd);
        try
        {
          cmd.ExecuteNonQuery();
        }
        catch (Exception ex)
        {
          throw new Exception(ex.Message);
        }
      }
    }

    // Позиционные "?" меняестя на именованные при работе не с Oleдрайвером
    string ToProviderSql(string sql, IDbCommand cmd)
    {
      // OleDb takes positional "?" as is.
      if (cmd is System.Data.OleDb.OleDbCommand)
        return sql;

      var ps = cmd.Parameters;
      var sb = new System.Text.StringBuilder(sql.Length + 16);
      int paramIndex = 0;

      foreach (char ch in sql)
      {
        if (ch != '?') { sb.Append(ch); continue; }

        if (paramIndex >= ps.Count)
          throw new InvalidOperationException("Недостаточно параметров для SQL с плейсхолдерами ?");

        var name = ((IDbDataParameter)ps[paramIndex++]).ParameterName ?? string.Empty;
        // A parameter named "id" turns its "?" into "@id", while ":id" stays unchanged.
        if (name.Length == 0 || name[0] != '@' && name[0] != ':')
          sb.Append('@');
        sb.Append(name);
      }

      return sb.ToString();
    }

  }
}
