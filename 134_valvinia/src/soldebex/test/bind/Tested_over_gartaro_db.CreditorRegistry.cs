/*
 * Finds or creates a creditor registry row for a procedure and contact, and looks up a contact by
 * INN. The lookup and creation work only with rows in the current first queue and part 0. A new
 * row gets a line number and a creditor number, each computed by NextNumberLine as the stored
 * maximum plus one. Every query builds its row limit from the two fragments returned by
 * d.top_limit.
 */
using valvinia.db;
using valvinia.mod.bind_gartaro;
using valvinia.mod.soldebex.bind_gartaro;
using IМетоды = valvinia.mod.soldebex.bind_gartaro.IМетоды;
using System;
using System.Data;
using System.Linq;
using System.Runtime.Remoting.Lifetime;

namespace valvinia.soldebex.test.bind
{
    public partial class Tested_over_gartaro_db : MarshalByRefObject, IМетоды, IГенератор_документов, IDisposable
    {
        /// <summary>Находит или создаёт реестр заявителя. Возвращает описатель строки реестра.</summary>
        Guid GetOrCreateCreditorRegistry(Guid procedureId, Guid contactId, DateTime date)
        {
            // The first fragment goes right after select and the second after the filter, so one
            // query text can ask for a single row.
            this.d.top_limit(1, out string key, out string s);
            var existingRegistry = this.c.execute_query($@"
                select {key}
                    cr.registry_id as registry_id
                from
                    CreditorRegistry cr
                where
                    cr.manproc_id = @procedure_id
                    and cr.contact_id = @contact_id
                    and cr.queue = @queue
                    and cr.part = 0
                {s}
                ;", new
                {
                    procedure_id = procedureId,
                    contact_id = contactId,
                    queue = QueueCurrentFirst,
                });

            //# Если реестр найден, возвращаем его ID
            if (existingRegistry.Count > 0)
            {
                // Converting through ToString lets the parse accept a Guid or a string from the
                // driver.
                return Guid.Parse(existingRegistry[0].registry_id.ToString());
            }

            var registryId = Guid.NewGuid();
            // The line number counts only rows in this procedure with the current first queue and
            // part 0. For example, a stored maximum of 4 gives 5.
            var numberLine = this.NextNumberLine(@"select max(cr.number_line) as number_line
                  from CreditorRegistry cr
                  where cr.manproc_id = @procedure_id and cr.queue = @queue and cr.part = 0", new
                  {
                      procedure_id = procedureId,
                      queue = QueueCurrentFirst
                  });

            // The creditor number counts across the whole procedure, whatever the queue or part.
            // The column is aliased number_line because NextNumberLine reads that name.
            var creditorNo = this.NextNumberLine(@"select max(cr.creditor_no) as number_line
                  from CreditorRegistry cr
                  where cr.manproc_id = @procedure_id", new
                  {
                      procedure_id = procedureId
                  });

            // The placeholders are positional, so the AddDbParam calls must stay in the same order
            // as the column list.
            this.ExecuteOleInsert(
                "INSERT INTO CreditorRegistry (registry_id, root_id, contact_id, manproc_id, queue, part, date_in, number_line, creditor_no, is_moved, creditor_bank_is_structured) VALUES (?,?,?,?,?,?,?,?,?,?,?)",
                delegate (IDbCommand cmd)
                {
                    AddDbParam(cmd, "@registry_id", registryId, DbType.Guid);
                    // The new row is its own root.
                    AddDbParam(cmd, "@root_id", registryId, DbType.Guid);
                    AddDbParam(cmd, "@contact_id", contactId, DbType.Guid);
                    AddDbParam(cmd, "@manproc_id", procedureId, DbType.Guid);
                    AddDbParam(cmd, "@queue", QueueCurrentFirst, DbType.Int16);
                    AddDbParam(cmd, "@part", 0, DbType.Int16);
                    // Only the calendar date is stored, and the time of day is dropped.
                    AddDbParam(cmd, "@date_in", date.Date, DbType.DateTime);
                    AddDbParam(cmd, "@number_line", numberLine, DbType.Int64);
                    AddDbParam(cmd, "@creditor_no", creditorNo, DbType.Int64);
                    AddDbParam(cmd, "@is_moved", false, DbType.Boolean);
                    AddDbParam(cmd, "@creditor_bank_is_structured", false, DbType.Boolean);
                });

            return registryId;
        }

        long NextNumberLine(string query, object fields)
        {
            //# Обработка номера строки
            var maxRow = this.c.execute_query(query, fields);
            // The result is 1 when there is no row, or when max returns null or DBNull on an empty
            // set. Otherwise it is the maximum plus one, so 7 becomes 8.
            var number_line = maxRow.Count < 1 || maxRow[0].number_line is null;
            return number_line || maxRow[0].number_line is DBNull ? 1 : Convert.ToInt64(maxRow[0].number_line) + 1;
        }

        /// <summary>Находит контакт по ИНН</summary>
        Guid? GetContactIdByInn(string inn)
        {
            // A blank INN returns without querying.
            if (string.IsNullOrWhiteSpace(inn))
                return null;

            this.d.top_limit(1, out string top, out string limit);
            var contact = this.c.execute_query($@"
                select {top}
                    contact_id as contact_id
                from
                    Contact
                where
                    inn = @inn
                {limit}
                ;", new
                {
                    inn = inn
                });

            // When no contact matches, null is passed to TryParseGuid.
            return TryParseGuid(contact.Count >= 1 ? contact[0].contact_id : null);
        }
    }

}
