/*
 * Searches a debtor's accounting units to fill a selection list. It finds the debtor's latest
 * procedure of the listed kinds, then queries property items and receivables rows. Both queries
 * are scoped to that procedure or, if there is none, to the debtor's tax number. Each surviving
 * row becomes an Item that wraps an Учётная_единица, with items added before receivables. When a
 * search string is given, rows are first filtered in SQL by substring and then ranked in memory by
 * word and phrase matches against the text and the address.
 */
using valvinia.mod.alravio.debtor.КМ;
using valvinia.mod.alravio.debtor.КМ.select2;
using valvinia.retp;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.Script.Serialization;
using valvinia.mod.alravio.bind_ama;

namespace valvinia.mod.alravio.bind_gartaro
{
  public partial class Tested_over_gartaro_db : MarshalByRefObject, IМетоды, IDisposable, IМетоды_работы_с_фотографиями
  {
    public Results найти_учётные_еденицы_КМ(string ИНН_должника, string поисковая_строка)
    {
      string rdbms = m_connection.rdbms();
      string mp_where, ic_where;
      // The search string is lowercased and trimmed, and null becomes empty. An empty value turns
      // off both the SQL filters and the ranking further down.
      var нормализованная_строка_поиска = поисковая_строка?.ToLower()?.Trim() ?? "";
      // Single quotes are doubled so the value stays inside its SQL literal, so o'k becomes o''k.
      // The search text gets the same treatment on the next line.
      var инн_для_запроса = ИНН_должника?.Replace("'", "''");
      var строка_для_запроса = нормализованная_строка_поиска.Replace("'", "''");

      // Rows are ordered by newest procedure start, so row 0 is the most recent procedure with
      // short name КП, РИ or УД for this tax number.
      var manager_procedure_rows = m_connection.execute_query($@"SELECT
				MP.manproc_id
			FROM (ManagerProcedure AS MP
			LEFT JOIN Deptor AS D ON D.deptor_id = MP.deptor_id)
			LEFT JOIN ProcedureList AS PL ON PL.procedure_id = MP.procedure_id
			WHERE D.inn = '{инн_для_запроса}' AND (PL.shortname = 'КП' OR PL.shortname = 'РИ' OR PL.shortname = 'УД')
			ORDER BY MP.procedure_start DESC", (object)null);

      string ActiveManagerProcedure = null;
      if(manager_procedure_rows.Count > 0)
      {
        ActiveManagerProcedure = ((dynamic)manager_procedure_rows[0]).manproc_id.ToString();
      }

      if(!string.IsNullOrEmpty(ActiveManagerProcedure))
      {
        // The tripled braces in the interpolated string produce literal braces, so an id abc
        // yields MP.manproc_id='{abc}'.
        mp_where = $"MP.manproc_id='{{{ActiveManagerProcedure}}}'";
      }
      else
      {
        // With no matching procedure, rows from every procedure of the debtor with this tax number
        // are considered.
        mp_where = $"D.inn='{инн_для_запроса}'";
      }
      if(!string.IsNullOrEmpty(нормализованная_строка_поиска))
      {
        if(rdbms == "mdb") {
          // The mdb branch uses LIKE, and every other value uses ILIKE with a backslash escape.
          // Both match the text against name, json or report_string.
          mp_where +=  $@"AND (IL.name LIKE '%{строка_для_запроса}%' OR
					IL.json LIKE '%{строка_для_запроса}%' OR
					IL.report_string LIKE '%{строка_для_запроса}%')";
        } else {
          mp_where +=  $@"AND (IL.name ILIKE '%{строка_для_запроса}%' ESCAPE '\' OR
					IL.json ILIKE '%{строка_для_запроса}%' ESCAPE '\' OR
					IL.report_string ILIKE '%{строка_для_запроса}%' ESCAPE '\')";
        }
      }

      // Receivables use the same scope as items, but the search only checks the debtor name.
      if(!string.IsNullOrEmpty(ActiveManagerProcedure))
      {
        ic_where = $"MP.manproc_id='{{{ActiveManagerProcedure}}}'";
      }
      else
      {
        ic_where = $"D.inn='{инн_для_запроса}'";
      }
      if(!string.IsNullOrEmpty(нормализованная_строка_поиска))
      {
        if(rdbms == "mdb") {
          ic_where +=  $@"AND (DD.DebitorName LIKE '%{строка_для_запроса}%')";
        } else {
          ic_where +=  $@"AND (DD.DebitorName ILIKE '%{строка_для_запроса}%' ESCAPE '\')";
        }
      }
      // The TOP 10 cap applies before the exclusions in code. Fewer than ten entries per source
      // can therefore come back even when more rows match.
      string sql_item_list_query = $@"SELECT TOP 10
				IL.item_id, IL.manproc_id, IL.group_id,
				IL.item_number, IL.name, IL.price_balance,
				IL.json, IL.is_personal, IL.price_manager,
				IL.owned_by_mortgagee, IL.owned_by_reason,
				IL.owned_by_price, IL.reason_for_exclusion,
				IL.quantity, IL.made_year, IL.valuta, IL.item_sum,
				IL.item_sold, IL.item_exclude, IL.is_write_off,
				IL.item_deposit, IL.claim_id, IL.inventory_number, IG.parent_group_id
			FROM ((ItemList AS IL
			LEFT JOIN ManagerProcedure AS MP ON MP.manproc_id = IL.manproc_id)
			LEFT JOIN Deptor AS D ON D.deptor_id = MP.deptor_id)
			LEFT JOIN ItemGroup AS IG ON IG.group_id = IL.group_id
			WHERE {mp_where}";

      string sql_deptors_debt_query = $@"SELECT TOP 10
				DD.id, DD.debtnumber, DD.debitorname,
				DD.debitoraddress, DD.summ, DD.debtdate,
				DD.debtvalue, DD.exactdate, DD.exactsumm,
				DD.debtstatus, DD.inn, DD.debitor_ogrn, DD.item_sold,
				DD.price_sold, DD.item_exclude, DD.sum_debited,
				DD.sum_exacted, DD.sum_repaid_debtor,
				DD.not_included, DD.is_sale_paid
			FROM 
				((DeptorsDebt AS DD
				LEFT JOIN ManagerProcedure AS MP ON MP.manproc_id = DD.manproc_id)
				LEFT JOIN Manager AS M ON M.manager_id = MP.manager_id)
				LEFT JOIN Deptor AS D ON D.deptor_id = MP.deptor_id
			WHERE {ic_where}";

      // Only pg rewrites the query text. For mdb and any other value, the queries run as written.
      if(rdbms == "pg")
      {
        sql_item_list_query = FixCommandTextTop(sql_item_list_query);
        sql_deptors_debt_query = FixCommandTextTop(sql_deptors_debt_query);
      }

      var il = m_connection.execute_query(sql_item_list_query, (object)null);
      var dd = m_connection.execute_query(sql_deptors_debt_query, (object)null);

      List<Item> res = new List<Item>();

      var jser = new JavaScriptSerializer();
      foreach (dynamic r in il)
      {
        // The key check handles rows that lack a json column. A missing or null json leaves json,
        // region and address null.
        var keys = ((IDictionary<string, object>)r).Keys;
        dynamic json = null;
        dynamic регион = null;
        dynamic адрес = null;
        if(keys.Contains("json") && r.json != null)
        {
          // The region comes from address.Region.text and the address from address.text. Each
          // lookup simply stops when a level is missing.
          json = jser.Deserialize<dynamic>(r.json);
          dynamic addr = null;
          json.TryGetValue("address", out addr);
          dynamic reg = null;
          if(addr != null)
          {
            addr.TryGetValue("Region", out reg);
          }
          if(reg != null)
          {
            reg.TryGetValue("text", out регион);
          }
          if(addr != null)
          {
            addr.TryGetValue("text", out адрес);
          }
        }
        List<ОЗалогодержателе> залогодержатели = собрать_залогодержателей(json as IDictionary<string, object>, r);
        // This unboxing cast requires group_id to hold a non-null Guid.
        Guid group_id = (Guid)r.group_id;

        if (KmSelectListExclusion.ShouldExcludeItemListRow(r, json as IDictionary<string, object>)) continue;
        // Rows from these two fixed groups are dropped, as are rows rejected by the exclusion
        // helper.
        if (group_id == Guid.Parse("00000018-0000-0000-0000-000000000000") || group_id == Guid.Parse("0000000B-0000-0000-0000-000000000000")) continue;

        string описание = "";
        string описание_дополненное = "";
        string код_класса = "";

        // Personal property is described by ИГ_для_торгов and other property by КМ_для_торгов.
        // Each is called once with true for the short text and once without it for the full text.
        if(r.is_personal)
        {
          описание = ИГ_для_торгов.текст_в_лот(group_id, r, true);
          описание_дополненное = ИГ_для_торгов.текст_в_лот(group_id, r);
          код_класса = ИГ_для_торгов.код_класса_ефрсб(r);
          // A row counts as pledged when it has any pledgee or a truthy item_deposit. The short
          // text then gets a (залог) prefix, and the full text gets a note listing the non-blank
          // pledgee names joined by commas, for example Банк А, Банк Б.
          if(залогодержатели.Count > 0 || IsTrue(GetRowValue(r, "item_deposit")))
          {
            описание = $"(залог) {описание}";
            var текст_залога = залогодержатели
              .Select(x => x.наименование)
              .Where(x => !string.IsNullOrWhiteSpace(x))
              .ToList();
            if(текст_залога.Count > 0)
            {
              описание_дополненное += $" Объект в залоге. Залогодержатель {string.Join(", ", текст_залога)}.";
            }
            else
            {
              описание_дополненное += $" Объект в залоге.";
            }
          }
        }
        else
        {
          // This mirrors the personal branch, except the class code is derived from both the row
          // and its group id.
          описание = КМ_для_торгов.получить_текст_по_ид_группы(group_id, r, true);
          описание_дополненное = КМ_для_торгов.получить_текст_по_ид_группы(group_id, r);
          код_класса = КМ_для_торгов.код_класса_ефрсб(r, group_id);
          if(залогодержатели.Count > 0 || IsTrue(GetRowValue(r, "item_deposit")))
          {
            описание = $"(залог) {описание}";
            var текст_залога = залогодержатели
              .Select(x => x.наименование)
              .Where(x => !string.IsNullOrWhiteSpace(x))
              .ToList();
            if(текст_залога.Count > 0)
            {
              описание_дополненное += $" Объект в залоге. Залогодержатель {string.Join(", ", текст_залога)}.";
            }
            else
            {
              описание_дополненное += $" Объект в залоге.";
            }
          }
        }

        var тип_точки_привязки = new List<string>(){код_класса};
        var груз = new eclass(){ id = код_класса };
        var классификация = new List<eclass>(){груз};

        Item добавь = new Item(){
          id = r.item_id.ToString(),
          text = описание,
          data = new Учётная_единица()
          {
            ama_id = r.item_id.ToString(),
            наименование = r.name,
            краткоеОписание = описание,
            полноеОписание = описание_дополненное,
            регион = регион,
            адрес = адрес,
            залогодержатели = залогодержатели.ToArray(),
            реквизиты = собрать_реквизиты(json as IDictionary<string, object>, r),
            классификация = классификация.ToArray()
          }
        };
        res.Add(добавь);
      }

      // Every receivable is described as the fixed group on the next line. Rows whose description
      // comes out blank are not added.
      foreach (dynamic r in dd)
      {
        if (KmSelectListExclusion.ShouldExcludeDebtorsDebtRow(r)) continue;
        var груз_id = Guid.Parse(@"0000000F-0000-0000-0000-000000000000");
        string name = КМ_для_торгов.получить_текст_по_ид_группы(груз_id, r);
        if(!string.IsNullOrWhiteSpace(name))
        {
          string код_класса = КМ_для_торгов.код_класса_ефрсб(r, груз_id);
          var тип_точки_привязки = new List<string>(){код_класса};
          var груз = new eclass(){ id = код_класса};
          var классификация = new List<eclass>(){груз};

          Item добавь = new Item(){
            id = r.id.ToString(),
            text = name,
            data = new Учётная_единица()
            {
              ama_id = r.id.ToString(),
              наименование = name,
              краткоеОписание = name,
              полноеОписание = name,
              залогодержатели = Array.Empty<ОЗалогодержателе>(),
              реквизиты = собрать_реквизиты_дебиторки(r),
              классификация = классификация.ToArray()
            }
          };
          res.Add(добавь);
        }
      }

      Item[] array = res.ToArray();

      // A search that finds nothing returns an empty array instead of going through the ranking.
      if(!array.Any() && !string.IsNullOrEmpty(нормализованная_строка_поиска)) {
        return new Results() { results = new Item[0] };
      }

      // Without a search string, the list keeps SQL order, with items before receivables.
      if(string.IsNullOrEmpty(нормализованная_строка_поиска))
      {
        return new Results() { results = array.ToArray() };
      }

      // Each search word adds 3 when found in the text and 1 when found in the address, and the
      // whole phrase adds 5 for each. For example, take the search дом москва with text жилой дом,
      // москва and address г. москва. Дом adds 3, москва adds 3 and 1, and the phrase matches
      // neither field, so the score is 7. Equal scores are sorted by text.
      var результат = array.OrderByDescending((x) => {
          int result = 0;
          var адрес_элемента = (x.data as Учётная_единица)?.адрес;

          // Splitting on spaces and the characters , . ! ? with empty parts removed means input
          // made only of punctuation adds no word points.
          foreach (var c in нормализованная_строка_поиска.Split(new char[] { ' ', ',', '.', '!', '?' }, StringSplitOptions.RemoveEmptyEntries))
          {
            if (x.text?.ToLower().Contains(c) == true) result += 3;
            if (адрес_элемента?.ToLower().Contains(c) == true) result += 1;
          }

          if (x.text?.ToLower().Contains(нормализованная_строка_поиска) == true) result += 5;
          if (адрес_элемента?.ToLower().Contains(нормализованная_строка_поиска) == true) result += 5;
          return result;
        })
        .ThenBy((x) => x.text).ToList();
      return new Results() { results = результат.ToArray() };
    }
  }
}
