/*
 * Resolves the manager linked to a procedure to a Contact id. GetManagerContactId reads one
 * manager row through a join on ManagerProcedure. It then tries an INN match, then a full-name
 * match across all Contact rows, and only after both fail calls CreateContactForManager. Every
 * query runs through c.execute_query, and the single-row queries splice in the fragments returned
 * by d.top_limit(1, ...).
 */
namespace valvinia.soldebex.test.bind
{
    public partial class Tested_over_gartaro_db : System.MarshalByRefObject, valvinia.mod.soldebex.bind_gartaro.IМетоды, valvinia.mod.bind_gartaro.IГенератор_документов, System.IDisposable
    {
        private System.Guid? GetContactIdByFullName(string contactName)
        {
            // The empty check runs on the normalized value, so a name that normalizes to null or
            // empty returns null before any query.
            contactName = NormalizeContactName(contactName);
            if (string.IsNullOrEmpty(contactName)) return null;

            // Every Contact row is loaded and matched in memory, because the compared name is
            // built by GetContactFullName, not read from a column.
            var rows = c.execute_query(@"
                select
                    contact_id as contact_id,
                    type_id as type_id,
                    lastname as lastname,
                    firstname as firstname,
                    middlename as middlename
                from
                    Contact
                ;", null);
            foreach (dynamic row in rows)
            {
                var full_name = NormalizeContactName(GetContactFullName(row));
                // Both sides went through NormalizeContactName, and the comparison ignores case,
                // so "IVANOV I" matches "ivanov i".
                if (!string.Equals(full_name, contactName, System.StringComparison.OrdinalIgnoreCase))
                    continue;

                // A matching row whose contact_id fails to parse is skipped and the scan goes on.
                // With duplicate names, the first parseable match in unordered query output wins.
                System.Guid? id = TryParseGuid(row.contact_id);
                if (id.HasValue)
                    return id;
            }

            return null;
        }

        private bool ContactExists(System.Guid contactId)
        {
            string top_name, top_condition;
            // top_name goes after select and top_condition after the where clause; both are
            // spliced in so the query asks for one row.
            d.top_limit(1, out top_name, out top_condition);

            return
                c.execute_query(@"
                select " + top_name + @"
                    contact_id as contact_id
                from
                    Contact
                where
                    contact_id = @contact_id
                " + top_condition + @"
                ;", new { contact_id = contactId })
                .Count > 0;
        }

        private System.Guid? GetManagerContactId(System.Guid procedureId)
        {
            string top_name, top_condition;
            d.top_limit(1, out top_name, out top_condition);

            var rows = c.execute_query(@"
                select " + top_name + @"
                    m.inn as inn,
                    m.lastname as lastname,
                    m.firstname as firstname,
                    m.middlename as middlename,
                    m.sex as sex,
                    m.phone as phone,
                    m.celphone as celphone,
                    m.fax as fax,
                    m.email as email,
                    m.a_index as a_index,
                    m.a_region as a_region,
                    m.a_city as a_city,
                    m.a_address as a_address,
                    m.passport_given as passport_given,
                    m.passport_number as passport_number,
                    m.passport_series as passport_series
                from
                    Manager m
                    inner join ManagerProcedure mp on mp.manager_id = m.manager_id
                where
                    mp.manproc_id = @procedure_id
                " + top_condition + @"
                ;", new { procedure_id = procedureId });
            // With no manager linked to the procedure, null is returned and no contact is created.
            if (rows.Count < 1) return null;

            // Only the first row is used; the query already asks for one.
            dynamic row = rows[0];
            var contactId = GetContactIdByInn(ToNullableString(row.inn));
            if (contactId != null)
                return contactId;

            var contactName = GetManagerName(row);
            contactId = GetContactIdByFullName(contactName);
            if (contactId != null)
                return contactId;

            return CreateContactForManager(row);
        }
    }
}
