/*
 * Supplies this partial class with a draft-posting entry point and a procedure lookup. Posting a
 * bid-announcement draft only echoes the payload as JSON to the console, while the lookup reads
 * the newest matching procedure from the shared connection.
 */
using valvinia.db;
using valvinia.mod.alravio.efrsb;
using System;
using System.Linq;
using valvinia.mod.evrono;
using valvinia.mod.alravio.procedure;

using valvinia.mod.alravio.bind_ama;

namespace valvinia.mod.alravio.bind_gartaro
{
    public partial class Tested_over_gartaro_db : MarshalByRefObject, IМетоды, IDisposable, IМетоды_работы_с_фотографиями
    {
        /// <summary>
        /// Serializes the publication to JSON, writes it to standard output and returns a fixed
        /// confirmation text whatever the content.
        /// </summary>
        public string Разместить_черновик_объявления_о_торгах_на_ЕФРСБ(На_публикацию_в_ЕФРСБ публикация)
        {
            var serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
            Console.WriteLine(serializer.Serialize(публикация));
            return "Ваше сообщение опубликовано через LORDATEC!";
        }

        public void Разместить_черновик_объявления_о_результатах_торгов_на_ЕФРСБ()
        {

        }

        public procedure.info получить_информацию_о_процедуре(string ИНН_должника, string ИНН_АУ)
        {
            // Keeps procedures whose manager and debtor INNs both match and sorts them by start
            // date, newest first.
            var sql = @"SELECT
                mp.verdict_id, mp.procedure_start, c.lastname as court_name,
                mp.beginFoundation as begin_foundation, mp.begin_foundation_court
            FROM ((ManagerProcedure AS mp
            LEFT JOIN Manager AS m ON mp.manager_id = m.manager_id)
            LEFT JOIN Deptor AS d ON mp.deptor_id = d.deptor_id)
            LEFT JOIN Contact AS c ON mp.contact_id = c.contact_id
            WHERE m.inn=@manager_inn AND d.inn=@deptor_inn
            ORDER BY mp.procedure_start DESC
            ;";

            var rows = m_connection.execute_query(sql, new { manager_inn = ИНН_АУ, deptor_inn = ИНН_должника });
            if (rows.Any())
            {
                // Only the first row, the most recent procedure, is used.
                var row = rows[0];
                // The date becomes yyyy-MM-dd text or stays null; the court name falls back to the
                // contact's lastname when begin_foundation_court is null.
                return new procedure.info
                {
                    номер_дела = row.verdict_id,
                    дата_введения_процедуры = (row.procedure_start == null
                        ? null
                        : row.procedure_start.ToString("yyyy-MM-dd")),
                    основание_процедуры = row.begin_foundation.ToString(),
                    наименование_суда = row.begin_foundation_court == null
                        ? row.court_name
                        : row.begin_foundation_court,
                };
            }
            // Null means no procedure links this manager and debtor.
            return null;
        }
    }
}
