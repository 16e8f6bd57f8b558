/*
 * Creates a Contact row for a manager object read through dynamic members and returns the new
 * row's id. The surname is required and is cut to 255 characters. Other text fields are cut to
 * per-column limits, and any null result is stored as an empty string. The row is written with one
 * parameterised INSERT, with the parameters filled by a callback on the command.
 */
using System;
using System.Data;

namespace valvinia.soldebex.test.bind
{
    public partial class Tested_over_gartaro_db : MarshalByRefObject, valvinia.mod.soldebex.bind_gartaro.IМетоды, valvinia.mod.bind_gartaro.IГенератор_документов, IDisposable
    {
        /// <summary>
        /// Fails before touching the database if the surname is null or empty, so no row is written
        /// for a nameless manager.
        /// </summary>
        private Guid CreateContactForManager(dynamic manager)
        {
            dynamic lastname = ToNullableString(manager.lastname);
            if (String.IsNullOrEmpty(lastname))
            {
                throw new Exception("Не найден контрагент АУ: у управляющего не указана фамилия");
            }
            else if (lastname.Length > 255)
            {
                // A 300-character surname keeps its first 255 characters. Because of the check
                // above, it is never null here and needs no empty-string fallback.
                lastname = lastname.Substring(0, 255);
            }
            // The id is generated on the client, so the caller gets the key back without reading
            // it from the database.
            Guid contactId = Guid.NewGuid();
            ExecuteOleInsert(
                "INSERT INTO Contact (contact_id, type_id, firstname, lastname, middlename, sex, inn, phone, celphone, fax, email, post_index, region1, city, a_address, passport_given, passport_number, passport_series, isAccredited, bank_is_structured) " +
                "VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)",
                new Action<IDbCommand>(cmd =>
                {
                    // The SQL uses positional "?" placeholders, so these calls must stay in the
                    // same order as the column list. Inserting or reordering one shifts every
                    // value after it into the wrong column.
                    AddDbParam(cmd, "@contact_id", contactId, DbType.Guid);
                    AddDbParam(cmd, "@type_id", ContactTypePerson, DbType.Guid);
                    AddDbParam(cmd, "@firstname", Truncate(ToNullableString(manager.firstname), 50) ?? string.Empty, DbType.String);
                    AddDbParam(cmd, "@lastname", lastname, DbType.String);
                    AddDbParam(cmd, "@middlename", Truncate(ToNullableString(manager.middlename), 50) ?? string.Empty, DbType.String);
                    AddDbParam(cmd, "@sex", ToBool(manager.sex), DbType.Boolean);
                    AddDbParam(cmd, "@inn", Truncate(ToNullableString(manager.inn), 20) ?? string.Empty, DbType.String);
                    AddDbParam(cmd, "@phone", Truncate(ToNullableString(manager.phone), 255) ?? string.Empty, DbType.String);
                    AddDbParam(cmd, "@celphone", Truncate(ToNullableString(manager.celphone), 25) ?? string.Empty, DbType.String);
                    AddDbParam(cmd, "@fax", Truncate(ToNullableString(manager.fax), 25) ?? string.Empty, DbType.String);
                    AddDbParam(cmd, "@email", Truncate(ToNullableString(manager.email), 255) ?? string.Empty, DbType.String);
                    // The post_index column takes its value from the manager's a_index member, cut
                    // to 6 characters.
                    AddDbParam(cmd, "@post_index", Truncate(ToNullableString(manager.a_index), 6) ?? string.Empty, DbType.String);
                    AddDbParam(cmd, "@region1", Truncate(ToNullableString(manager.a_region), 255) ?? string.Empty, DbType.String);
                    AddDbParam(cmd, "@city", Truncate(ToNullableString(manager.a_city), 100) ?? string.Empty, DbType.String);
                    AddDbParam(cmd, "@a_address", Truncate(ToNullableString(manager.a_address), 255) ?? string.Empty, DbType.String);
                    AddDbParam(cmd, "@passport_given", Truncate(ToNullableString(manager.passport_given), 255) ?? string.Empty, DbType.String);
                    AddDbParam(cmd, "@passport_number", Truncate(ToNullableString(manager.passport_number), 25) ?? string.Empty, DbType.String);
                    AddDbParam(cmd, "@passport_series", Truncate(ToNullableString(manager.passport_series), 25) ?? string.Empty, DbType.String);
                    // Both flags are always stored as false for contacts created here.
                    AddDbParam(cmd, "@isAccredited", false, DbType.Boolean);
                    AddDbParam(cmd, "@bank_is_structured", false, DbType.Boolean);
                }));
            return contactId;
        }
    }
}
