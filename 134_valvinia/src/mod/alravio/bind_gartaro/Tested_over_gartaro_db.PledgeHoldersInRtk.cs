/*
 * Looks up pledge holders in the creditor registry tables for a claim id and for an item id, and
 * merges the rows into one list. Each id is first normalized to braced GUID form, and an id that
 * does not parse produces no query. Each built query runs in turn over m_connection. Each row's
 * name is the first non-blank of short name, creditor name and registry name. Names that repeat,
 * ignoring case and surrounding spaces, are dropped. Two further helpers read strings and nested
 * objects from deserialized JSON dictionaries by trying candidate keys in order.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.OleDb;
using System.Linq;
using System.Web.Script.Serialization;

using valvinia.mod.alravio.bind_ama;

namespace valvinia.mod.alravio.bind_gartaro
{
    public partial class Tested_over_gartaro_db : MarshalByRefObject, IМетоды, IDisposable, IМетоды_работы_с_фотографиями
    {
        /// <summary>
        /// Returns an empty list when neither id parses or no rows are found. Claim rows are added
        /// before item rows, so a name found by both queries keeps its entry from the claim query.
        /// </summary>
        private List<valvinia.mod.alravio.debtor.КМ.ОЗалогодержателе> найти_залогодержателей_в_ртк(
            string claim_id, string item_id)
        {
            var claim = FormatGartaroGuid(claim_id);
            var item = FormatGartaroGuid(item_id);
            var queries = new List<string>();

            if (!string.IsNullOrEmpty(claim))
            {
                queries.Add(@"SELECT C.name AS creditor_name, C.shortname, C.inn, C.contact_id, CL.claim_id, CR.name AS registry_name
                FROM ((CreditorClaim AS CL
                INNER JOIN CreditorRegistry AS CR ON CR.registry_id = CL.registry_id)
                INNER JOIN Creditor AS C ON C.contact_id = CR.contact_id)
                WHERE CL.claim_id = '" + claim + "'");
            }

            if (!string.IsNullOrEmpty(item))
            {
                queries.Add(@"SELECT C.name AS creditor_name, C.shortname, C.inn, C.contact_id, CL.claim_id, CR.name AS registry_name
                FROM (((ItemListCreditorClaim AS ILCC
                INNER JOIN CreditorClaim AS CL ON CL.claim_id = ILCC.claim_id)
                INNER JOIN CreditorRegistry AS CR ON CR.registry_id = CL.registry_id)
                INNER JOIN Creditor AS C ON C.contact_id = CR.contact_id)
                WHERE ILCC.item_id = '" + item + "'");
            }

            var result = new List<valvinia.mod.alravio.debtor.КМ.ОЗалогодержателе>();

            foreach (var query in queries)
            {
                // A failing query is only logged, so the other query still runs and holders
                // already collected stay in the result.
                try
                {
                    var rows = m_connection.execute_query(query, null);
                    if (rows == null || !rows.Any()) continue;

                    foreach (dynamic row in rows)
                    {
                        // Candidates are tried in order of preference. For example, a blank
                        // shortname and a creditor_name of " X " give "X". A row with no usable
                        // name is skipped.
                        string name = FirstNonEmpty(
                            Convert.ToString(GetRowValue(row, "shortname")),
                            Convert.ToString(GetRowValue(row, "creditor_name", "name", "fullname", "creditorname")),
                            Convert.ToString(GetRowValue(row, "registry_name")));

                        if (string.IsNullOrEmpty(name)) continue;

                        AddPledgeHolder(result, new valvinia.mod.alravio.debtor.КМ.ОЗалогодержателе
                        {
                            ama_id = Convert.ToString(GetRowValue(row, "claim_id", "contact_id")) ?? "",
                            наименование = name,
                            ИНН = Convert.ToString(GetRowValue(row, "inn"))
                        });
                    }
                }
                catch (Exception ex)
                {
                    log.Debug("не удалось прочитать залогодержателя из РТК: " + ex.Message);
                }
            }

            return result;
        }

        private static void AddPledgeHolder(List<valvinia.mod.alravio.debtor.КМ.ОЗалогодержателе> holders, valvinia.mod.alravio.debtor.КМ.ОЗалогодержателе holder)
        {
            // The name is trimmed on the holder itself before comparison, so "Bank " and "bank"
            // count as one holder and the first one added is kept.
            if (holder == null || string.IsNullOrWhiteSpace(holder.наименование)) return;

            holder.наименование = holder.наименование.Trim();
            if (holders.Any(existing => string.Equals(existing.наименование, holder.наименование, StringComparison.OrdinalIgnoreCase))) return;

            holders.Add(holder);
        }

        /// <summary>
        /// Accepts input with or without braces and surrounding whitespace. Returns null for blank
        /// or unparsable input and for Guid.Empty. Otherwise returns the default hyphenated
        /// lower-case form wrapped in braces, which is the text placed into the WHERE clauses.
        /// </summary>
        private static string FormatGartaroGuid(string value)
        {
            if (string.IsNullOrWhiteSpace(value)) return null;

            Guid guid;
            if (Guid.TryParse(value.Trim().Trim('{', '}'), out guid) && guid != Guid.Empty)
                return "{" + guid.ToString() + "}";

            return null;
        }

        /// <summary>
        /// Returns null when there are no arguments or every value is blank.
        /// </summary>
        private static string FirstNonEmpty(params string[] values)
        {
            foreach (var value in values)
            {
                if (!string.IsNullOrWhiteSpace(value))
                    return value.Trim();
            }
            return null;
        }

        /// <summary>
        /// A key whose value is not a dictionary is passed over and the next key is tried.
        /// </summary>
        private static IDictionary<string, object> GetJsonObject(IDictionary<string, object> json, params string[] keys)
        {
            if (json == null) return null;

            foreach (var key in keys)
            {
                object value;
                if (json.TryGetValue(key, out value))
                {
                    var nested = value as IDictionary<string, object>;
                    if (nested != null) return nested;
                }
            }

            return null;
        }

        /// <summary>
        /// Values that are nested dictionaries or lists are passed over. Blank text, "0" and "null"
        /// in any case count as missing. For example, with keys inn and tax on {"inn":"0","tax":"
        /// 77 "}, the result is "77".
        /// </summary>
        private static string GetJsonString(IDictionary<string, object> json, params string[] keys)
        {
            if (json == null) return null;

            foreach (var key in keys)
            {
                object value;
                if (json.TryGetValue(key, out value) && value != null
                    && !(value is IDictionary)
                    && !(value is IList))
                {
                    var text = Convert.ToString(value)?.Trim();
                    if (!string.IsNullOrEmpty(text) && text != "0" && !text.Equals("null", StringComparison.OrdinalIgnoreCase))
                        return text;
                }
            }

            return null;
        }
    }
}
