/*
 * Looks for committed inserts that would duplicate a master row, first by the table's keys and
 * then by each additional key group from the master's TableInfo. Each matching group adds its own
 * ConflictInsert2, so one object can yield several.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using DataAccess;
using Persistence;

namespace GALRIRIX.SyncData
{
    public class FinderConflictsInsert2 : FinderConflicts
    {
        internal FinderConflictsInsert2(SyncEngine master)
            : base(master)
        {
        }

        protected override bool IsCheckObject(ObjectSync obj)
        {
            return obj.IsInsert && obj.IsCommit;
        }

        protected override List<Conflict> Find(ObjectSync obj)
        {
            List<Conflict> list = new List<Conflict>();

            MasterStore.MasterDatabase db = this.Master.MasterDb;

            // проверка по ключам
            TableSync tc = db.FindTable(obj.Table.TableName);
            this.AddKeyConflict(list, tc, obj, obj.Keys);

            // проверка по дополнительным ключам
            TableInfo tabinfo = ((DatabaseBase)db).ListTableInfo.FirstOrDefault(ti => String.Compare(ti.Name, obj.Table.TableName, ignoreCase: true) == 0);
            if (tabinfo != null && tabinfo.AdditionalKeys != null)
            {
                foreach(var arr_keys in tabinfo.AdditionalKeys)
                {
                    FieldValue[] keys = TableSync.GetFieldValues(obj.Row.Row, arr_keys);
                    this.AddKeyConflict(list, tc, obj, keys);
                }
            }

            return list;
        }

        internal void AddKeyConflict(List<Conflict> list, TableSync tc, ObjectSync obj, FieldValue[] keys)
        {
            // A group with any null or DBNull value is skipped, so a row with an empty column in a
            // group is never matched on that group.
            if (keys.Count(fv => fv.Value == null || fv.Value is DBNull) > 0)
                return;

            DataRow row = tc.FindRowByFields(keys);
            if (row != null)
                list.Add(new ConflictInsert2(this.Master, obj, row));
        }
    }
}
