/*
 * Turns contacts fetched through a ContactSyncManager into DataRow objects shaped by a schema of
 * list-source columns followed by the standard columns. Initialize must run first to store the
 * manager and list source and to build the schema table. Enumerate then yields nothing until
 * SetReady(true) has been called, and nothing after Dispose. Each Enumerate call fetches once and
 * yields a single item: the complete list of rows built by ToRows.
 */
using Api;
using App.Grid;
using App.Quarters;
using Dialogs2;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using OBVEVO.Analytics.Serialization;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Search
{
    [ComVisible(true)]
    public class ContactExporter : IRowEnumerator
    {
        [SpecialName]
        public bool GetReady()
        {
            return this.ready;
        }

        /// <summary>
        /// Enumerate checks this flag on each call. The field starts false, so callers must set it
        /// true after Initialize before any rows are produced.
        /// </summary>
        [SpecialName]
        public void SetReady(bool value)
        {
            this.ready = value;
        }

        public void Initialize(ContactSyncManager syncManager, ListSource listSource)
        {
            this.syncManager = syncManager;
            this.listSource = listSource;
            // The table only supplies the schema for NewRow, and rows built from it are never
            // added to it. Columns.Add throws on a name already present, so field names must be
            // distinct across the list-source columns and the standard columns.
            this.table = new DataTable();
            this.syncManager.MaxResults(25);
            if (!Information.IsNothing(listSource))
            {
                ColumnDefinition[] columns = listSource.Columns;
                for (int index = 0; index < checked(columns.Length); index++)
                {
                    ColumnDefinition column = columns[index];
                    this.table.Columns.Add(column.FieldName);
                }
            }
            ColumnDefinition[] standardColumns = ListSource.StandardColumns;
            for (int index = 0; index < checked(standardColumns.Length); index++)
            {
                ColumnDefinition column = standardColumns[index];
                this.table.Columns.Add(column.FieldName);
            }
        }

        public IEnumerable Enumerate(object filter)
        {
            if (Information.IsNothing(this.syncManager) || !this.GetReady() || this.disposed)
            {
                yield break;
            }
            // Enumerate is an iterator, so the fetch runs on the first MoveNext of the returned
            // sequence, not when Enumerate is called.
            string text = Conversions.ToString(filter);
            ContactQuery query = new ContactQuery();
            // Like Initialize, this reads listSource only when it is not null.
            if (!Information.IsNothing(this.listSource))
            {
                query.Name(this.listSource.Options.A());
            }
            // A single item is yielded, the whole list, rather than one item per row.
            yield return this.ToRows(this.syncManager.FetchContacts(text, query));
        }

        private IEnumerable ToRows(IList<ContactLite> contacts)
        {
            List<DataRow> list = new List<DataRow>();
            using (IEnumerator<ContactLite> enumerator = contacts.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    ContactLite contactLite = enumerator.Current;
                    DataRow dataRow = this.table.NewRow();
                    // The first list-source column shows stitle, falling back to title when stitle
                    // is null or empty. A non-null listSource must therefore have at least one
                    // column, or Columns[0] throws.
                    if (!Information.IsNothing(this.listSource))
                    {
                        dataRow[this.listSource.Columns[0].FieldName] = RuntimeHelpers.GetObjectValue(Interaction.IIf(string.IsNullOrEmpty(contactLite.stitle), contactLite.title, contactLite.stitle));
                    }
                    // Null string fields become empty strings. Every ColumnKeys name must be a
                    // column of table, or the row indexer throws.
                    dataRow[ContactSyncManager.ColumnKeys.NameColumnAlt] = RuntimeHelpers.GetObjectValue(Interaction.IIf(contactLite.address != null, contactLite.address, string.Empty));
                    dataRow[ContactSyncManager.ColumnKeys.StatusColumnAlt] = RuntimeHelpers.GetObjectValue(Interaction.IIf(contactLite.ogrn != null, contactLite.ogrn, string.Empty));
                    dataRow[ContactSyncManager.ColumnKeys.LabelColumn] = RuntimeHelpers.GetObjectValue(Interaction.IIf(contactLite.inn != null, contactLite.inn, string.Empty));
                    dataRow[ContactSyncManager.ColumnKeys.LabelColumnAlt] = RuntimeHelpers.GetObjectValue(Interaction.IIf(contactLite.okpo != null, contactLite.okpo, string.Empty));
                    dataRow[ContactSyncManager.ColumnKeys.DateColumn] = RuntimeHelpers.GetObjectValue(Interaction.IIf(contactLite.stitle != null, contactLite.stitle, string.Empty));
                    dataRow[ContactSyncManager.ColumnKeys.DateColumnAlt] = RuntimeHelpers.GetObjectValue(Interaction.IIf(contactLite.title != null, contactLite.title, string.Empty));
                    dataRow[ContactSyncManager.ColumnKeys.NameColumn] = RuntimeHelpers.GetObjectValue(Interaction.IIf(contactLite.fio != null, contactLite.fio, string.Empty));
                    // id is stored as it is, without the null-to-empty step used for the other
                    // fields.
                    dataRow[ContactSyncManager.ColumnKeys.ValueColumn] = contactLite.id;
                    dataRow[ContactSyncManager.ColumnKeys.EmailColumn] = RuntimeHelpers.GetObjectValue(Interaction.IIf(contactLite.addressf != null, contactLite.addressf, string.Empty));
                    dataRow[ContactSyncManager.ColumnKeys.EmailColumnAlt] = RuntimeHelpers.GetObjectValue(Interaction.IIf(contactLite.date_reg != null, contactLite.date_reg, string.Empty));
                    dataRow[ContactSyncManager.ColumnKeys.PhoneColumn] = RuntimeHelpers.GetObjectValue(Interaction.IIf(contactLite.region != null, contactLite.region, string.Empty));
                    list.Add(dataRow);
                }
            }
            return list;
        }

        public void Dispose()
        {
            // Only the flag is set. A later Enumerate call yields nothing, but a fetch already
            // under way is not stopped.
            this.disposed = true;
        }

        private bool ready;

        private ContactSyncManager syncManager;

        private DataTable table;

        private ListSource listSource;

        private bool disposed;
    }
}
